/*
 * Declares a reload strategy that raises DataChanged and can be cleaned.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload
{
    public interface IMDataReloadStrategy
    {
        event EventHandler DataChanged;
        void Clean();
    }
}
