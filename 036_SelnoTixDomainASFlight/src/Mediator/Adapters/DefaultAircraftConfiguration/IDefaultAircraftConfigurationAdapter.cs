/*
 * Declares one read-only call returning default aircraft configuration rows, with no filter
 * parameters, so any selection by aircraft or airport happens in the caller.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightDefaultAircraftConfiguration;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASGenericConverters;
using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.DefaultAircraftConfiguration
{
    /// <summary>
    /// Source of the default aircraft configuration rows that the manager reads (implemented by MDefaultAircraftConfigurationCSVAdapter).
    /// </summary>
    public interface IDefaultAircraftConfigurationAdapter
    {
        /// <summary>
        /// Takes no arguments, so each call yields the whole set; the IEnumerable result promises
        /// no ordering or materialisation.
        /// </summary>
        IEnumerable<EDefaultAircraftConfiguration> LoadDefaultAircraftConfigurations();
    }
}
