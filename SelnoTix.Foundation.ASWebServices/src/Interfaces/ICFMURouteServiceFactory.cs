using SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface ICFMURouteServiceFactory
    {
        /// <summary>A client of the CFMU route service.</summary>
        ICFMURouteService GetCFMURouteService();
    }
}
