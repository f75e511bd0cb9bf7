using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.DataReload;

namespace SelnoTix.Domain.Configurations.Adapters
{
    /// <summary>
    /// What a poll of the web configurations found: changes, or the error that stopped it.
    /// </summary>
    public class DataReloadChanges : IDataReloadChanges
    {
        public bool HasChanges { get; set; }
        public bool IsError { get; set; }
        public string Error { get; set; }
    }
}
