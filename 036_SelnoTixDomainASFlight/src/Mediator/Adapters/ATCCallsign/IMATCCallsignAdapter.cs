/*
 * Declares the read contract for ATC callsign rows, pairing the rows themselves with a flag that
 * tells whether their source data has changed.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.ASFlight.Entity.FlightATCCallsign;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.Airport;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.ATCCallsign
{
    /// <summary>
    /// Source of the ATC callsign rows that the manager reads (implemented by MATCCallsignCSVAdapter).
    /// </summary>
    public interface IMATCCallsignAdapter
    {
        /// <summary>
        /// Declared as IEnumerable, so callers should not assume the result is a materialised list.
        /// </summary>
        IEnumerable<EATCCallsign> GetATCCallsigns();
        /// <summary>
        /// Only a getter is declared, and nothing in this interface resets the flag.
        /// </summary>
        bool IsATCCallsignDataChanged { get; }
    }
}
