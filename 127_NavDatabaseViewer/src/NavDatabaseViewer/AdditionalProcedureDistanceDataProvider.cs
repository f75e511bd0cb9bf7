/*
 * Wraps an additional procedure distance manager so the viewer can look up, list and delete extra
 * distances tied to a procedure, runway and final point. Lookups go straight to the manager; this
 * class adds null guards, a 0.0 default, debug logging on failure, and a fixed sort order for
 * per-airport lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace NavDatabaseViewer
{
    public class AdditionalProcedureDistanceDataProvider
    {
        private readonly IMAdditionalProcedureDistancesManager
            _additionalProcedureDistanceManager;

        public AdditionalProcedureDistanceDataProvider(
            IMAdditionalProcedureDistancesManager additionalProcedureDistanceManager)
        {
            _additionalProcedureDistanceManager = additionalProcedureDistanceManager;
        }

        /// <summary>
        /// Finds the extra distance for one procedure, runway and last point by passing their
        /// identifiers to the manager. If several records match, the first one the manager returns
        /// is used.
        /// </summary>
        internal double GetAdditionalDistance(IAirport airport, ESIDSTAR airportProcedure, IRunway runwayConnection,
            ESIDSTARPoint lastPoint)
        {
            // With no procedure, runway or point there is nothing to look up, so it returns 0.0
            // without calling the manager. The airport is not checked here.
            if (airportProcedure == null || runwayConnection == null || lastPoint == null)
            {
                return 0.0;
            }

            var additionalDistance = new List<IAdditionalProcedureDistance>();
            try
            {
                additionalDistance = _additionalProcedureDistanceManager.GetAdditionalProcedureDistances(airport,
                     airportProcedure.Identifier, runwayConnection, lastPoint.Identifier).ToList();
            }
            catch (Exception ex)
            {
                // The error is logged at debug level with its full text and then rethrown, so the
                // caller still gets the exception.
                ASLogManager.Instance.GetLogger(typeof(AirportsViewModel))
                    .DebugFormat("Error getting additional procedure distances.{0}{1}", Environment.NewLine,
                        ex.ToString());
                throw;
            }

            // No matching record means no extra distance, so 0.0 is returned.
            if (!additionalDistance.Any())
            {
                return 0.0;
            }

            return additionalDistance.First().Distance;
        }

        internal IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistancesForAirport(IAirport airport)
        {
            // Sorts by procedure identifier, then runway identifier, then point identifier, and
            // builds the list right away, so the manager is called only once. A record with a null
            // Runway would throw here.
            return _additionalProcedureDistanceManager.GetAdditionalProcedureDistancesForAirport(airport).OrderBy(l => l.ProcedureIdentifier)
                .ThenBy(l => l.Runway.Identifier).ThenBy(l => l.PointIdentifier).ToList();
        }

        internal IEnumerable<IAdditionalProcedureDistance> GetAllAdditionalProcedureDistances()
        {
            return _additionalProcedureDistanceManager.GetAllAdditionalProcedureDistances();
        }

        /// <summary>
        /// Passes the item straight to the manager.
        /// </summary>
        public void DeleteAdditionalDistance(IAdditionalProcedureDistance item)
        {
            _additionalProcedureDistanceManager.DeleteAdditionalDistance(item);
        }
    }
}
