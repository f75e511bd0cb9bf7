/*
 * Carries the result of a reload poll: whether data changed, plus an error flag and message.
 */
namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.DataReload
{
    public interface IDataReloadChanges
    {
        bool HasChanges { get; set; }
        bool IsError { get; set; }
        string Error { get; set; }
    }
}
