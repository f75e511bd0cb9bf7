/*
 * Hands out flight registration services bound to a user. The constructor stores the specification
 * in the base, CreateSpecificClient supplies FlightRegistrationClient, and
 * GetFlightRegistrationService wraps the base's client together with the given user in a new
 * FlightRegistrationService.
 */
using System.ServiceModel;
using ASInterfaces.UserInterfaces;
using GarneRixWebService.Interfaces;
using GarneRixWebService.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// Builds FlightRegistrationClient clients over the BasicHttpBinding that the registered specification describes.
    /// </summary>
    public class FlightRegistrationServiceFactory : WebServiceFactoryBase<IFlightRegistration>, IWebServiceFactory<IFlightRegistration>, IFlightRegistrationServiceFactory
    {
        public FlightRegistrationServiceFactory(GarneRixWebService.Interfaces.IWebServiceSpecification webServiceSpecification)
        {
            WebServiceSpecification = webServiceSpecification;
        }

        protected override ClientBase<IFlightRegistration> CreateSpecificClient(BasicHttpBinding binding, EndpointAddress endpoint)
        {
            return new FlightRegistrationClient(binding, endpoint);
        }

        /// <summary>
        /// The user is passed on unchecked, so a null user reaches the wrapper as null; each call
        /// gives a separate wrapper, so different users get separate services.
        /// </summary>
        public IFlightRegistrationService GetFlightRegistrationService(IUser user)
        {
            return new Services.FlightRegistrationService((FlightRegistrationClient)CreateWebServiceClient(), user);
        }
    }
}
