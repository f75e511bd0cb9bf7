/*
 * Bundles the user, polling interval and web service context that a data reload needs.
 */
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces.WebConfigurations;

namespace SelnoTix.Domain.Configurations.Adapters
{
    class PrinterSettingsDataReloadContext : IDataReloadContext
    {
        public PrinterSettingsDataReloadContext(IUser user, int pollingIntervalMinutes, IWebConfigurationsContext printerSettingsContext)
        {
            User = user;
            PollingIntervalMinutes = pollingIntervalMinutes;
            // The cast throws if the given context does not also implement IWebServiceContext;
            // PrinterSettingsContext implements both.
            WebServiceContext = (IWebServiceContext)printerSettingsContext;
        }

        public IUser User { get; }
        public int PollingIntervalMinutes { get; }
        public IWebServiceContext WebServiceContext { get; set; }
    }
}
