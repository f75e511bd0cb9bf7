/*
 * Declares one read-only call yielding MEL entries typed as the IEMel interface, not a concrete
 * entity, with no arguments, so selection by aircraft or item and any caching happen outside this
 * contract.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.Mel;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.Mel;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASFlight.Entity;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Mel
{
    /// <summary>
    /// Source of the MEL rows that the manager reads (implemented by MMelCsvAdapter).
    /// </summary>
    public interface IMMelAdapter
    {
        /// <summary>
        /// Callers should code against IEMel only; the contract makes no promise about which class
        /// backs each element or about element order.
        /// </summary>
        IEnumerable<IEMel> GetMels();
    }
}
