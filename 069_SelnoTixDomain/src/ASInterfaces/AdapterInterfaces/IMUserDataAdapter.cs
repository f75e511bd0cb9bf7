using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using System;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    /// <summary>
    /// User data source that raises DataChanged and reloads by a pluggable strategy.
    /// </summary>
    public interface IMUserDataAdapter
    {
        /// <summary>
        /// Event raised, when data is changed (none, partial or complete)
        /// </summary>
        event EventHandler DataChanged;

        /// <summary>
        /// Strategy decides when data is reloaded.
        /// </summary>
        IMDataReloadStrategy ReloadStrategy { get; set; }

        void Clean();
    }
}
