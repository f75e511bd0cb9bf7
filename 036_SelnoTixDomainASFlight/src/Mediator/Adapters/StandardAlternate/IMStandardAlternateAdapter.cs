/*
 * Declares one parameterless read returning every standard alternate row, with no filter or write
 * members.
 */
using SelnoTix.Domain.ASFlight.Entity.StandardAlternate;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.PelroVo;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.StandardAlternate
{
    /// <summary>
    /// Source of the standard alternate rows that the manager reads (implemented by MStandardAlternateCSVAdapter).
    /// </summary>
    public interface IMStandardAlternateAdapter
    {
        /// <summary>
        /// Callers choose the alternates for a given airport from this full sequence; the contract
        /// promises neither order nor uniqueness.
        /// </summary>
        IEnumerable<EStandardAlternate> GetStandardAlternates();
    }
}
