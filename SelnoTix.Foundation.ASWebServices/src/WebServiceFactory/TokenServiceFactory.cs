/*
 * Hands out Services.TokenService wrappers for the IToken contract. CreateSpecificClient supplies
 * a TokenClient, and GetTokenService casts CreateWebServiceClient's result to that type and wraps
 * it.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.TokenServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds TokenClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class TokenServiceFactory : WebServiceFactoryBase<IToken>, IWebServiceFactory<IToken>, ITokenServiceFactory
    {
        public TokenServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IToken> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new TokenClient(binding, endpoint);
        }

        public ITokenService GetTokenService()
        {
            // Each call builds a new wrapper. The cast throws InvalidCastException unless
            // CreateWebServiceClient returns a TokenClient.
            return new Services.TokenService((TokenClient)CreateWebServiceClient());
        }
    }
}
