using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using System;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    /// <summary>
    /// Interface for classes, which read all avaibable data from source.
    /// </summary>
    public interface IMWXDataAdapter
    {
        event EventHandler DataChanged;

        /// <summary>
        /// Get or set the ReloadStrategy
        /// </summary>
        IMDataReloadStrategy ReloadStrategy { get; set; }
    }
}
