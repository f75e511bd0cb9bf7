/*
 * Builds service wrappers for runway analysis. The base class turns the specification into a
 * binding and endpoint, CreateSpecificClient supplies the concrete generated client, and
 * GetRunwayAnalysisGarneRixService adds user credentials and wraps the client.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;
using GarneRixWebService.WebServiceSpecification;

namespace GarneRixWebService.WebServiceFactory
{
    public class RunwayAnalysisGarneRixServiceFactory : WebServiceFactoryBase<IRWAService>, IWebServiceFactory<IRWAService>, IRunwayAnalysisGarneRixServiceFactory
    {

        public RunwayAnalysisGarneRixServiceFactory(WebServiceSpecification.WebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        /// <summary>
        /// The base class calls this hook once the binding and endpoint are ready. Because it
        /// returns an RWAServiceClient, the cast in GetRunwayAnalysisGarneRixService succeeds.
        /// </summary>
        protected override ClientBase<IRWAService> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            var client = new RWAServiceClient(binding, endpoint);

            return client;
        }

        public IRunwayAnalysisGarneRixService GetRunwayAnalysisGarneRixService(string userName, string passWord)
        {
            var baseClient = CreateWebServiceClient();
            var client = baseClient as RWAServiceClient;

            //************************
            //*** User Seccurity ***
            //************************
            if (WebServiceSpecification.UseUserAuthentication)
            {
                // Credentials are set only when authentication is on and both values are
                // non-empty. Otherwise the client goes out with no user name set, even though the
                // binding may expect one.
                if (!string.IsNullOrEmpty(userName) && !string.IsNullOrEmpty(passWord))
                {
                    client.ClientCredentials.UserName.UserName = userName;
                    client.ClientCredentials.UserName.Password = passWord;
                }
            }

            var service = new Services.RunwayAnalysisGarneRixService(client);

            return service;
        }
    }
}
