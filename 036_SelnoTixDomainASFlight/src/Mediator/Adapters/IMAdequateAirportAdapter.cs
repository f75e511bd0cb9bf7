/*
 * Declares one parameterless read of the user-defined adequate airport rows, returned as
 * EAdequateAirport entities and so distinct from the navigation-database airports returned by the
 * available adequate airport contract.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using ASInterfaces.UserInterfaces;
using ASConfiguration;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters
{
    /// <summary>
    /// Source of the user-defined adequate airports that the manager reads (implemented by MAdequateAirportCSVFileAdapter).
    /// </summary>
    public interface IMAdequateAirportAdapter
    {
        /// <summary>
        /// No airport or route argument narrows the result; every call covers the whole set.
        /// </summary>
        IEnumerable<EAdequateAirport> GetAdequateAirports();
    }
}
