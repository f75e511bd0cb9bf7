/*
 * Holds what a polling reload needs: the user, a settable web service context and a polling
 * interval in minutes.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.DataReload
{
    public interface IDataReloadContext
    {
        IWebServiceContext WebServiceContext { get; set; }
        IUser User { get; }
        int PollingIntervalMinutes { get; }
    }
}
