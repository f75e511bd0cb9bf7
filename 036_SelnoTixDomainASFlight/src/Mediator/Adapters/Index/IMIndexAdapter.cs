/*
 * Declares one parameterless read of the index rows; the contract exposes no lookup by key, so
 * callers that need one entry search the returned sequence.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.Index;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.Configurations;
using SelnoTix.Domain.Configurations.Entity.Settings.CSVAdapterSettings;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Index
{
    /// <summary>
    /// Source of the index rows that the manager reads (implemented by MIndexCSVAdapter).
    /// </summary>
    public interface IMIndexAdapter
    {
        /// <summary>
        /// Takes no filter, so every call returns the whole set, which may be empty.
        /// </summary>
        IEnumerable<EIndex> GetIndexes();
    }
}
