/*
 * Declares a service that returns a change report for a given reload context.
 */
namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.DataReload
{
    public interface IPollingDataReloadService
    {
        IDataReloadChanges GetChanges(IDataReloadContext dataReloadContext);
    }
}
