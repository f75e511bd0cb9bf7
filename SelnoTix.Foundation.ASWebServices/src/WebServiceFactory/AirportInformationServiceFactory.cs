using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.WebServiceFactory
{
    /// <summary>
    /// The airport information service's factory that the shell registers; no part calls the service yet.
    /// </summary>
    public class AirportInformationServiceFactory : IAirportInformationServiceFactory
    {
    }
}
