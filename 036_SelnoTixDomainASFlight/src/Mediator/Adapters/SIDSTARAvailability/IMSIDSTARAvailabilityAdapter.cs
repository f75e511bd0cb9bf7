/*
 * Declares one parameterless read of SID/STAR availability rows; no airport, runway or time
 * argument narrows it, so callers select the rows that apply to a procedure after the call.
 */
using ASConfiguration;
using SelnoTix.Domain.ASFlight.Entity.FlightSIDSTARAvailability;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.Airport;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability
{
    /// <summary>
    /// Source of the SID/STAR availability rows that the manager reads (implemented by MSIDSTARAvailabilityCSVAdapter).
    /// </summary>
    public interface IMSIDSTARAvailabilityAdapter
    {
        /// <summary>
        /// Returns the full set on each call as an IEnumerable, with no ordering promised.
        /// </summary>
        IEnumerable<ESIDSTARAvailability> GetSIDSTARAvailability();
    }
}
