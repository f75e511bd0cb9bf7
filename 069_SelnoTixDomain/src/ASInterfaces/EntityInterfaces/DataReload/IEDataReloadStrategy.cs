/*
 * Exposes a single DataChanged event with the standard EventHandler signature.
 */
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DataReload
{
    public interface IEDataReloadStrategy
    {
        event EventHandler DataChanged;
    }
}
