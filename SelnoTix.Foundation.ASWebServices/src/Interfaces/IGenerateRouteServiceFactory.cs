using SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IGenerateRouteServiceFactory
    {
        /// <summary>
        /// A client of the route generation service.
        /// </summary>
        IGenerateRouteService GetGenerateRouteService();
    }
}
