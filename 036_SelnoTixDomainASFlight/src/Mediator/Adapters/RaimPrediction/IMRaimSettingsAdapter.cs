/*
 * Declares one read call returning RAIM settings per aircraft as EAircraftRaimSettings rows. There
 * are no parameters and no write or reload members, so matching a flight's aircraft to its
 * settings row is done by the caller from the full set.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FlightRaimSettings;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RaimPrediction;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using System.IO;
using SelnoTix.Domain.ASFlight.Entity.Mel;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.RaimPrediction
{
    /// <summary>
    /// Source of the RAIM settings rows that the manager reads (implemented by MRaimSettingsCSVAdapter).
    /// </summary>
    public interface IMRaimSettingsAdapter
    {
        /// <summary>
        /// An aircraft without a row simply has no entry in the sequence; this contract supplies no
        /// default for it.
        /// </summary>
        IEnumerable<EAircraftRaimSettings> GetRaimSettings();
    }
}
