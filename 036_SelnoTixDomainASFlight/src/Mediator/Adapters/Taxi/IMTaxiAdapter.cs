/*
 * Declares one read-only call returning taxi rows, with no airport or runway argument, so matching
 * a row to a departure or arrival is done by the caller.
 */
using ASConfiguration;
using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Domain.Airport;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;
using System.IO;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Taxi
{
    /// <summary>
    /// Source of the taxi rows that the manager reads (implemented by MTaxiCSVAdapter).
    /// </summary>
    public interface IMTaxiAdapter
    {
        /// <summary>
        /// Each call returns the whole set as an IEnumerable, which may be empty.
        /// </summary>
        IEnumerable<ETaxi> GetTaxiItems();
    }
}
