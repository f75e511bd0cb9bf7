/*
 * Declares two reads that both take a flight specification: one returning runway collections per
 * airport and one returning runway selections, so each result depends on the specification passed
 * in.
 */
using SelnoTix.Domain.ASFlight.Entity.RunwaySelection;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Unity;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.RunwaySelection
{
    /// <summary>
    /// Source of the runway selections that the manager reads (implemented by MRunwaySelectionWebServiceAdapter).
    /// </summary>
    public interface IMRunwaySelectionAdapter
    {
        /// <summary>
        /// Results come grouped as EAirportRunwayCollection items rather than as a flat runway
        /// list.
        /// </summary>
        IEnumerable<EAirportRunwayCollection> GetAllRunways(IEFlightSpecification flightSpecification);
        IEnumerable<ERunwaySelection> GetRunwaySelections(IEFlightSpecification flightSpecification);
    }
}
