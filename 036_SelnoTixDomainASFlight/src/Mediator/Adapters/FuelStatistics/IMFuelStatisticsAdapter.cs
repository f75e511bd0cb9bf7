/*
 * Declares one read-only call that yields fuel statistics typed by the IEFuelStatistic interface
 * rather than a concrete entity, so callers work with whatever implementation the adapter
 * supplies. It has no parameters or write members, so filtering by flight or aircraft is left to
 * consumers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FuelStatistics;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using System.IO;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using System.Collections;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics
{
    /// <summary>
    /// Source of the fuel statistics rows that the manager reads (implemented by MFuelStatisticsCsvAdapter).
    /// </summary>
    public interface IMFuelStatisticsAdapter
    {
        /// <summary>
        /// Because the elements are interfaces, callers cannot rely on a concrete type; casting to
        /// one is not backed by this contract.
        /// </summary>
        IEnumerable<IEFuelStatistic> GetFuelStatistics();
    }
}
