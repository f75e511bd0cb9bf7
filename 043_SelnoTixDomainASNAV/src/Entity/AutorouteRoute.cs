using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Class describes an autoroute route
    /// </summary>
    public class AutorouteRoute
    {
        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        public AutorouteRoute(IAirport departureAirport, IAirport destinationAirport)
        {
            DepartureAirport = departureAirport;
            DestinationAirport = destinationAirport;
        }

        #endregion Constructor

        #region Public Properties

        /// <summary>
        /// Initial flightlevel (if STAR level are marked with *) in feet MSL higher than 30999 or in hundreds of feet MSL lower than 31000
        /// </summary>
        public int InitialFlightlevel { get; set; }

        /// <summary>
        /// Gets the Full path (Combination of Start path and RoutePath)
        /// </summary>
        /// <returns>Route path</returns>
        public List<AutorouteSegment> FullPath { get { return Combine(StartPath, RoutePath); } }

        /// <summary>
        /// Combines the Start and the Route path. Removes redundancy 
        /// </summary>
        /// <param name="startPath"></param>
        /// <param name="routePath"></param>
        /// <returns></returns>
        private List<AutorouteSegment> Combine(List<AutorouteSegment> startPath, List<AutorouteSegment> routePath)
        {
            // With no start path the route path is returned as it is, or a new empty list when it
            // is null or empty.
            if (startPath == null || !startPath.Any())
            {
                if (routePath == null || !routePath.Any())
                {
                    return new List<AutorouteSegment>();
                }
                else
                {
                    return routePath;
                }
            }

            // With a non-empty start path and no or an empty route path, the start path is returned
            // as it is.
            if (routePath == null || !routePath.Any())
            {
                return StartPath;
            }

            // When the start path ends where the route path begins, the route's first segment is
            // treated as redundant.
            if (startPath.Last().ToPoint.Equals(routePath.First().FromPoint))
            {
                // A copy without it is joined, so RoutePath itself keeps the segment.
                routePath = routePath.Skip(1).ToList();
            }

            // If the route path held only that redundant segment, the start path alone is
            // returned.
            if (!routePath.Any())
            {
                return startPath;
            }

            // A new list is built here, so adding the route segments leaves StartPath unchanged.
            List<AutorouteSegment> tmp = new List<AutorouteSegment>(startPath);
            tmp.AddRange(routePath);
            return tmp;
        }

        /// <summary>
        /// Path from departure airport to Route
        /// </summary>
        public List<AutorouteSegment> StartPath { get; set; }

        /// <summary>
        /// Actual route path
        /// </summary>
        public List<AutorouteSegment> RoutePath { get; set; }

        /// <summary>
        /// Indicates if DCT sections contain SRS connections
        /// </summary>
        public bool DoesRouteContainSRSParts
        {
            get
            {
                // Combine never returns null, so this check always passes.
                if (FullPath != null)
                {
                    return FullPath.Any(s => s.ConnectionType == RouteConnectionType.SRSConnection);
                }
                return false;
            }
        }

        /// <summary>
        /// Departure airport
        /// </summary>
        public IAirport DepartureAirport { get; private set; }

        /// <summary>
        /// Destination airport
        /// </summary>
        public IAirport DestinationAirport { get; private set; }
        #endregion
    }
}
