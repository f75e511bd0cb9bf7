/*
 * Hands out crew briefing user services. The base class keeps the specification passed in,
 * CreateSpecificClient makes a CrewBriefingUserClient from the binding and endpoint it is given,
 * and GetCrewBriefingUserService wraps the client the base returns in a new
 * CrewBriefingUserService.
 */
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds CrewBriefingUserClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class CrewBriefingUserServiceFactory : WebServiceFactoryBase<ICrewBriefingUser>, IWebServiceFactory<ICrewBriefingUser>, ICrewBriefingUserServiceFactory
    {
        public CrewBriefingUserServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<ICrewBriefingUser> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new CrewBriefingUserClient(binding, endpoint);
        }

        public ICrewBriefingUserService GetCrewBriefingUserService()
        {
            // Every call creates a fresh wrapper, so two calls never return the same object.
            return new Services.CrewBriefingUserService((CrewBriefingUserClient)CreateWebServiceClient());
        }
    }
}
