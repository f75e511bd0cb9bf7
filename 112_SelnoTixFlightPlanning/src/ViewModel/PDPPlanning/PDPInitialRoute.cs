using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.ExtensionMethods;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning {
    /// <summary>
    /// Pairs an initial flight route with its waypoints, each holding the ATC route string up to it
    /// and the distance flown to it.
    /// </summary>
    public class PDPInitialRoute {

        private EFlightRoute m_FlightRoute;

        private List<InitialPDPRouteWaypoint> m_InitialRouteWaypoints;

        /// <summary>
        /// Initializes a new instance of the PDPInitialRoute class with a specified FlightRoute
        /// and list of intial route waypoints
        /// </summary>
        /// <param name="initialRoute">the intial route</param>
        /// <param name="waypoints">the initial route waypoints</param>
        public PDPInitialRoute(EFlightRoute initialRoute, 
                               List<InitialPDPRouteWaypoint> waypoints) {

            m_FlightRoute = initialRoute;
            m_InitialRouteWaypoints = waypoints;
        }

        /// <summary>
        /// Finds the intial route waypoint matching the PDP point passed
        /// </summary>
        /// <param name="pdpPoint">The PDP point to match</param>
        /// <returns>a initial route point or null if not found</returns>
        internal InitialPDPRouteWaypoint FindWaypoint(PDPPoint pdpPoint){

            // Matches by route point index first; an identifier can repeat on a route, so the
            // index is the more exact key.
            InitialPDPRouteWaypoint waypoint = 
                m_InitialRouteWaypoints.Find(w => w.Waypoint.Index == pdpPoint.RoutePointIndex);

            // If we can't find it by index we will attempt 
            // to find it by it's identifier
            if (waypoint == null) {
                // Falls back to the first waypoint with this identifier, which may not be the
                // intended one when an identifier repeats.
                waypoint = FindWaypointByIdentifier(pdpPoint.Identifier);
            }

            return waypoint;
        }

        /// <summary>
        /// Finds the intial route waypoint matching the pdp point passed.
        /// </summary>
        /// <param name="waypointId">The waypoint identifier to match</param>
        /// <returns>a intial route point or null if not found</returns>
        internal InitialPDPRouteWaypoint FindWaypointByIdentifier(string waypointId) {
            
            // Returns the first match only, so a repeated identifier always resolves to its
            // earliest occurrence.
            InitialPDPRouteWaypoint waypoint =
                m_InitialRouteWaypoints.Find(w => w.Waypoint.WaypointId == waypointId);
            return waypoint;
        }

        internal EFlightRoute Route {
            get { return m_FlightRoute; }
        }

        /// <summary>
        /// Calculates the route distance of the intial route references within this initial
        /// route object
        /// </summary>
        internal double CalculateRoutedistance() {

            if (Route == null) {
                throw new Exception("Error calculating route distance - route is missing (null)");
            }

            if (m_InitialRouteWaypoints == null || !m_InitialRouteWaypoints.Any()) {
                throw new Exception(String.Format("Error calculating route distance - no route waypoints found on route: {0}", Route.ATCRoute));
            }

            // The last waypoint excludes the destination airport, so the leg from it to the
            // destination is added. For example, 1200 flown to the last waypoint plus 85 onward
            // gives 1285.
            InitialPDPRouteWaypoint lastRouteWaypoint = m_InitialRouteWaypoints.Last();
            
            double distance = lastRouteWaypoint.DistanceToWaypoint +
                              lastRouteWaypoint.Waypoint.Position.CalculateDistance(Route.DestinationAirport.Airport
                                                                                          .Position);

            return distance;
        }

        /// <summary>
        /// Gets the initial route waypoints
        /// </summary>
        internal List<InitialPDPRouteWaypoint> GetWaypoints() { return m_InitialRouteWaypoints; }

        /// <summary>
        /// Gets the last route waypoint in the initial route(usually the destination aerodrome)
        /// </summary>
        internal InitialPDPRouteWaypoint GetLastRouteWaypoint() {
            // Throws InvalidOperationException when the waypoint list is empty.
            return m_InitialRouteWaypoints.Last();
        }

        /// <summary>
        /// Gets the index of the route waypoint corresponding to the route point passed
        /// </summary>
        /// <param name="routePoint">The required route waypoint</param>
        /// <returns>The index of the route waypoint or -1 if not found</returns>
        internal int GetRouteWaypointIndex(IMainlogWaypoint routePoint){

            if (routePoint == null) {
                throw new Exception("RoutePoint is missing (null)");
            }

            if (m_InitialRouteWaypoints == null) {
                throw new Exception("The collection: InitialRouteWaypoints has not been initialized correctly");
            }

            int index = -1;
            // Compares by identifier, not by index, so the first waypoint with a repeated
            // identifier wins.
            for (int i = 0; i < m_InitialRouteWaypoints.Count; i++) {

                if (m_InitialRouteWaypoints[i].Waypoint.WaypointId == routePoint.WaypointId) {
                    index = i;
                    break;
                }
            }

            return index;
        }

        /// <summary>
        /// Gets an ATC route string from the start of the initial route to the waypoint specified
        /// matching the index
        /// </summary>
        /// <param name="index">the waypoint index on the route (zero based)</param>
        /// <returns>an ATC route string</returns>
        internal string GetATCRouteToPointIndex(int index) {

            string atcRouteToPoint = string.Empty;
            foreach (InitialPDPRouteWaypoint waypoint in m_InitialRouteWaypoints) {

                if (waypoint.Waypoint.Index == index) {
                    atcRouteToPoint = waypoint.ATCRoute;
                    break;
                }
            }

            // An empty ATC string is treated the same as an index that was not found, so a
            // waypoint whose route string was never built also throws.
            if (string.IsNullOrEmpty(atcRouteToPoint)) {
                throw new Exception("Waypoint index not found in initial route waypoints");
            }

            return atcRouteToPoint;
        }

        /// <summary>
        /// Gets the route distance from the start of the route to the specified route waypoint
        /// </summary>
        /// <param name="routePoint">The route waypoint to examine</param>
        /// <returns>The route distance to the waypoint</returns>
        internal double GetRouteDistanceToWaypoint(IMainlogWaypoint routePoint){

            if (routePoint == null) {
                throw new Exception("RoutePoint is missing (null)");
            }

            if (m_InitialRouteWaypoints == null) {
                throw new Exception("InitialRouteWaypoints has not been initialized correctly");
            }

            int rwpIndex = GetRouteWaypointIndex(routePoint);

            if (rwpIndex < 0) {
                throw new Exception(String.Format(
                "The waypoint: {0} was not found in the InitialRouteWaypoints collection",
                routePoint.WaypointId));
            }

            return m_InitialRouteWaypoints[rwpIndex].DistanceToWaypoint;
        }

        /// <summary>
        /// Get the top of descent waypoint on the route
        /// </summary>
        internal IMainlogWaypoint GetTODWaypoint() {
            // Searches the full route waypoints, because top of descent is filtered out of the
            // initial route waypoints.
            return m_FlightRoute.RouteWaypoints.Where(w => w.WaypointId == "-TOD-").Select(w => w).FirstOrDefault();
        }

    }
}
