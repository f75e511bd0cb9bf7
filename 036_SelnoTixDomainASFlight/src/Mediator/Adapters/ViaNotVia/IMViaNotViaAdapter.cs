/*
 * Declares one parameterless read of the standard via/not-via rows; the contract has no per-flight
 * variant, so callers narrow the full set themselves.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.FlightViaNotVia;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.Configurations.Entity.Settings.CSVAdapterSettings;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.ViaNotVia
{
    /// <summary>
    /// Source of the standard via/not-via rows that the manager reads (implemented by MViaNotViaCSVAdapter).
    /// </summary>
    public interface IMViaNotViaAdapter
    {
        /// <summary>
        /// Returns all the standard rows in one sequence; nothing in this interface adds or removes
        /// entries.
        /// </summary>
        IEnumerable<EViaNotVia> GetStandardViaNotVia();
    }
}
