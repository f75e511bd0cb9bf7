/*
 * Declares a single read-only contract that yields the ATC remarks rows; it has no write, delete
 * or change-tracking members, so any reload handling lies outside it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASFlight.Entity.FlightATCRemarks;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.ATCRemarks
{
    /// <summary>
    /// Source of the ATC remarks rows that the manager reads (implemented by MATCRemarksCSVAdapter).
    /// </summary>
    public interface IMATCRemarksAdapter
    {
        /// <summary>
        /// Returns IEnumerable rather than a list, so a caller that enumerates more than once
        /// should copy the result first instead of assuming the sequence is stored.
        /// </summary>
        IEnumerable<EATCRemarks> GetATCRemarks();
    }
}
