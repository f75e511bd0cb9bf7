using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.ExtensionMethods;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning {

    /// <summary>
    /// Provides a factory to create routes used by the PDP Calculator
    /// </summary>
    internal class PDPRouteFactory {

        private readonly EFlightSpecification m_FlightSpec;

        private readonly CRouteDataController m_PDPRouteDataController;
        
        /// <summary>
        /// Initializes a new instance of the PDPRouteFactory class
        /// </summary>
        /// <param name="flightSpec">The flight spec</param>
        /// <param name="pdpRouteDataController">the PDP Route Data Controller</param>
        public PDPRouteFactory(EFlightSpecification flightSpec, CRouteDataController pdpRouteDataController)
        {
            if (flightSpec == null) {
                throw new ArgumentNullException("flightSpec");
            }

            m_FlightSpec = flightSpec;
            m_PDPRouteDataController = pdpRouteDataController;
        }

        internal EPDPRoute MergeInitialRouteWithPdpRoute(EFlightSpecification flightSpec,
                                                         PDPInitialRoute pdpInitialRoute,
                                                         EPDPRoute pdpRoute,
                                                         PDPPoint pdpPoint) {

            // Merging the routes here....
            string routeToPDPPoint = pdpInitialRoute.GetATCRouteToPointIndex(pdpPoint.RoutePointIndex);
            string routeFromPDPPoint = pdpRoute.ATCRoute;


            // Joins the route to the PDP point and the onward route with a direct segment, e.g.
            // "A1 ABC" and "XYZ B2" give "A1 ABC DCT XYZ B2".
            string atcRouteToAlternative = string.Format("{0} DCT {1}", routeToPDPPoint, routeFromPDPPoint);
 
            return CreatePDPRoute(flightSpec, atcRouteToAlternative, pdpPoint.Identifier, 
                    pdpInitialRoute.Route.PDPFuelPackage.TotalFuel);
        }


        private EPDPRoute CreatePDPRoute(EFlightSpecification flightSpec,
                                         string atcRouteToAlternate, 
                                         string pdpPointIdentifier, 
                                         ASMass pdpBaseLineActualFuel) {

            if (flightSpec == null || 
                (flightSpec.PDPFlightRouteController == null)) {
                return null;
            }

            EPDPRoute pdpRoute = flightSpec.PDPFlightRouteController.CreatePDPRoute(
                                    m_PDPRouteDataController.GetFlightRules(),
                                    atcRouteToAlternate, 
                                    pdpPointIdentifier);

            // The merged route takes the initial route's total fuel as its baseline, so later fuel
            // comparisons are made against the initial route.
            pdpRoute.PDPFuelPackage = new EPDPFuelPackage() { BaseLineActualFuel = pdpBaseLineActualFuel };

            return pdpRoute;

        }


        /// <summary>
        /// Creates a route to an alternate
        /// </summary>
        /// <param name="flightSpec">the flightspec</param>
        /// <param name="initialRoute">the intial route</param>
        /// <param name="intermediateRoutePosition">the position of the route alternate</param>
        public EPDPRoute CreateRouteToAlternate(EFlightSpecification flightSpec, 
                                                PDPInitialRoute initialRoute,
                                                IntermediateRoutePosition intermediateRoutePosition){
            if (initialRoute == null || intermediateRoutePosition == null) {
                return null;
            }

            EFlightRoute route = initialRoute.Route;
            if (route == null || route.RouteWaypoints == null || !route.RouteWaypoints.Any()) {
                return null;
            }


            // 1. Create an ATC Route to string here....
            string atcRouteToAlternate = CreateATCRouteToAlternate(intermediateRoutePosition, initialRoute);

            if (string.IsNullOrEmpty(atcRouteToAlternate)) {
                return null;
            }

            string routeDestination = string.Empty;
            // With no extra miles the route ends on the named route point; otherwise it ends at a
            // formatted position beyond it.
            if (Math.Abs(intermediateRoutePosition.AdditionalMiles) < Double.Epsilon) {
                routeDestination = intermediateRoutePosition.RoutePoint.WaypointId;
            }
            else {
                routeDestination = intermediateRoutePosition.Position.FormatPosition();
            }

            EPDPRoute pdpRoute = flightSpec.PDPFlightRouteController.CreatePDPRoute(
                                    m_PDPRouteDataController.GetFlightRules(),
                                    atcRouteToAlternate,
                                    routeDestination);


            pdpRoute.SetSIDWithSource(route?.SID, route?.SidSource);

            // Copy data....
            if (route?.PDPFuelPackage?.BaseLineActualFuel != null) {
                pdpRoute.PDPFuelPackage = new EPDPFuelPackage();
                pdpRoute.PDPFuelPackage.BaseLineActualFuel = route.PDPFuelPackage.BaseLineActualFuel;
            }

            return pdpRoute;
        }


        public PDPInitialRoute CreatePDPInitialRoute(EFlightRoute initialRoute) {
            return new PDPInitialRoute(initialRoute, GetRouteWaypoints(initialRoute));
        }


        /// <summary>
        /// Creates route waypoints from an intial route
        /// </summary>
        /// <param name="initialRoute">The intial flight route</param>
        /// <returns>initial route waypoints</returns>
        private List<InitialPDPRouteWaypoint> GetRouteWaypoints(EFlightRoute initialRoute){

            // Airports and synthetic points (TOC, TOD, ETP and similar) are left out because they
            // never appear as tokens in the ATC route string.
            List<InitialPDPRouteWaypoint> routeWaypoints = 
            initialRoute.RouteWaypoints
                .Where(w => (w.WaypointId != initialRoute.DepartureAirport.Airport.Identifier) &&
                       (w.WaypointId != initialRoute.DestinationAirport.Airport.Identifier) &&
                       !s_WaypointExcludeRegEx.IsMatch(w.WaypointId) // We must exclude TOC,TOD and ETP waypoints here
                )
                .Select(
                    w => new InitialPDPRouteWaypoint { Waypoint = w }
                ).ToList();


            // Ok now we set the ATC for all waypoints....
            CreateRouteWaypointsATC(initialRoute, routeWaypoints);

            // Set route distances....
            CalculateRouteWaypointsDistances(initialRoute, routeWaypoints);

            return routeWaypoints;
        }


        /// <summary>
        /// Creates the ATC Route for each route waypoint in the collection provided
        /// </summary> 
        /// <param name="route">the intial flight route</param>
        /// <param name="routeWaypoints">A list of route waypoints</param>
        private void CreateRouteWaypointsATC(EFlightRoute route, List<InitialPDPRouteWaypoint> routeWaypoints){

            string atcRouteWithoutSidStar = route.ATCRouteWithoutSIDSTAR;
            
            // These two lists stay parallel: entry i of routeSectionPassed is the route text
            // before the waypoint in orderedWaypointsPassed at i.
            List<string> orderedWaypointsPassed = new List<string>();
            List<string> routeSectionPassed = new List<string>();

            int atcRouteSearchStartIndex = 0;

            GetLogger().Debug("Processing routeWaypoints list - number of items: " + routeWaypoints.Count);
            foreach (InitialPDPRouteWaypoint rwp in routeWaypoints) {

                if ((rwp == null) || (rwp.Waypoint == null)) {
                    continue;
                }

                IMainlogWaypoint waypoint = rwp.Waypoint;
                string waypointId = waypoint.WaypointId;
                if (!string.IsNullOrEmpty(waypointId)) {
                    waypointId = waypointId.ToUpperInvariant();
                }

                GetLogger().DebugFormat("Processing waypoint: {0}", waypointId);

                // Note that we can't just look for the waypoint string here Lat/Longs are not provided
                // with minutes...don't know why....but we have to insert zero to find the string in some circumstances....
                string atcWaypointString = waypoint.Position.FormatPosition();
                // Lat/long positions in the ATC string omit zero minutes, so these are stripped
                // before searching.
                atcWaypointString = clsPosition.RemoveZeroMinutes(atcWaypointString);

                // Is the waypoint string in the route string - Compare the Identifier with ...
                if (DoesAtcStringContainWaypointIdentifier(atcRouteWithoutSidStar, waypointId)

                    || atcRouteWithoutSidStar.Contains(atcWaypointString)) { 

                    GetLogger().DebugFormat("ATCString contains waypoint: {0}", waypointId);
                    int index;
                    try {

                    // The search starts at the previous match, so a repeated identifier resolves
                    // to its next occurrence along the route.
                    index = GetWaypointIndexInAtcString(atcRouteWithoutSidStar, waypointId, atcRouteSearchStartIndex);

                    if (index < 0) {
                        index = atcRouteWithoutSidStar.IndexOf(atcWaypointString, atcRouteSearchStartIndex, StringComparison.Ordinal);
                    }

                    // so index is first occurance of atcRouteString in which waypoint.ATCString is contained...
                    if ((index < 0) || (index > atcRouteWithoutSidStar.Length)) {
                        GetLogger().DebugFormat("Waypoint index in ATC Route out of bounds. The search for waypoint: {0} resulted in an out of bounds value", waypointId);
                        // One unlocated waypoint stops the whole pass; waypoints that were already
                        // matched keep their sections, and later ones fall back below.
                        break;
                    }

                    atcRouteSearchStartIndex = index;
                    }
                    catch (Exception e) {
                        GetLogger().DebugFormat("Error occurred creating route waypoints ATC: {0}{1}", Environment.NewLine, e.ToString());
                        throw;
                    }

                    orderedWaypointsPassed.Add(waypointId);
                    // Ok so we have passed a portion of the route to get to this waypoint
                    // let's add it to the collection....
                    routeSectionPassed.Add(atcRouteWithoutSidStar.Substring(0, index).Trim()); 

                }
            }

            
            string builtATCString = string.Empty;
            int atcLengthIndex = 0;

            GetLogger().Debug("Creating ATC string for each waypoint");
          
            // Now order the remaining waypoints
            foreach (InitialPDPRouteWaypoint routeWaypoint in routeWaypoints) {

                IMainlogWaypoint waypoint = routeWaypoint.Waypoint;
                GetLogger().DebugFormat("Creating ATC string for waypoint: {0}", waypoint.WaypointId);

                if (orderedWaypointsPassed.Contains(waypoint.WaypointId)) {

                    // Searching from the current position keeps repeated identifiers aligned with
                    // their own route sections.
                    atcLengthIndex = orderedWaypointsPassed.FindIndex(
                        atcLengthIndex, w => w == waypoint.WaypointId);
                    builtATCString = string.Format("{0} {1}", 
                        routeSectionPassed[atcLengthIndex], waypoint.WaypointId);
                    ++atcLengthIndex;

                } else if (atcLengthIndex < routeSectionPassed.Count) {
                    builtATCString = string.Format("{0} {1}", 
                        routeSectionPassed[atcLengthIndex], waypoint.WaypointId);
                }

                GetLogger().DebugFormat("ATC string is: {0}", builtATCString);
                // Set the ATC for each route waypoint....
                routeWaypoint.ATCRoute = builtATCString.Trim();
            }
        }


        private int GetWaypointIndexInAtcString(string atcString, string waypointIdentifier, int startIndex = 0) {

            if (string.IsNullOrEmpty(atcString) || string.IsNullOrEmpty(waypointIdentifier)) {
                return -1;
            }

            // First look for waypointIdentifier surrounded by a space one either side
            int index =  atcString.IndexOf(" " + waypointIdentifier + " ", startIndex, StringComparison.Ordinal);

            // The check is greater than zero because a leading space before the identifier at
            // index 0 is impossible; a match returns the identifier's position just after its
            // space.
            if (index > 0) {
                // return index after space
                return index + 1;
            }

            // Now the starting space with the waypoint followed by a '/' - (e.g. KAINA/0220 - a waypoint with an altitude or speed)
            index = atcString.IndexOf(" " + waypointIdentifier + "/", startIndex, StringComparison.Ordinal);

            if (index > 0) {
                // return index after space
                return index + 1;
            }

            // Only checked on the first search, since later searches have already moved past the
            // start of the string.
            if (startIndex == 0 && atcString.StartsWith(waypointIdentifier)) {
                // Handle the situation where the route starts with the waypoint....
                return 0;
            }

            // Now handle anomalies in the ATC route string - for example sometime an ATC route string has 2 consecutive spaces where the waypoint should be
            // e.g. COYBA YT  H44   "H44" should be after the space...because we are possibly identifing a location in the strring by using the identifier"H44" 
            // ..this is the way the nav databse data is stored...(bad data)
            if (startIndex == 0) {
                // We will check for success on the first route string token only....
                int index2 = atcString.IndexOf(" ", startIndex, StringComparison.InvariantCulture);
                // Only the first token is examined, to handle a double space where the identifier
                // follows.
                if ((index2 >= 0) && (index2 < atcString.Length - 1) &&
                (atcString.Substring(index2 + 1).StartsWith(waypointIdentifier))) {
                        return index2 + 1;
                    }

            }

            // We may have a scenario where the waypoint identifier is at the end of an ATC route string....
            // e.g. " RODEV RODEV6" - here we want the second RODEV6...so we want the indexOf for " RODEV6" + 1....        
            if (atcString.EndsWith(" " + waypointIdentifier)) {
                // Index of the trailing identifier, e.g. " RODEV RODEV6" with RODEV6 gives 13 - 6
                // = 7.
                return atcString.Length - waypointIdentifier.Length;
            }

            return -1;
        }

        private bool DoesAtcStringContainWaypointIdentifier(string atcString, string waypointIdentifier) {

            if (string.IsNullOrEmpty(atcString) || string.IsNullOrEmpty(waypointIdentifier)) {
                return false;
            }

            // STRATEGY.....
            // BECAUSE ATC ROUTE REQUIRES THAT THE GEOGRAPHIC IDENTIFIER FOR A POSITION LOCATION
            // WE SHOULD EXPECT THE STRING TO BE SURROUNDED BY SPACES
            // BUT WE SHOULD ALSO BE PREPARED FOR THE SITUATION WHERE THE WAYPOINT
            // IS FOLLOWED BY A '/' WITH AN ALTITUE OR SPEED ETC....

            // is the waypointIdentifier surrounded by spaces...
            if (atcString.Contains(" " + waypointIdentifier + " ")) {
                return true;
            }

            // is it followed by a '/' for a waypoint with an altitude or speed
            if (atcString.Contains(" " + waypointIdentifier + "/")) {
                return true;
            }

            // Next we need to tokenise the string to get all parts
            char[] splitChar = { ' ' };
            // Tokenising catches identifiers at the very start or end, which have no space on one
            // side.
            List<string> tokens = atcString.Split(splitChar, StringSplitOptions.RemoveEmptyEntries).ToList();

            // Does one of the tokens match the waypointIdentifier
            if (tokens.Any(item => item == waypointIdentifier)) {
                return true;
            }

            // Does one of the tokens start with the waypointIdentifier and altitude specifier
            if (tokens.Any(item => item.StartsWith(waypointIdentifier + "/"))) {
                return true;
            }

            return false;
        }

        private void CalculateRouteWaypointsDistances(EFlightRoute route, 
            List<InitialPDPRouteWaypoint> routeWaypoints) {

            if (route == null || routeWaypoints == null) {
                throw new Exception("GetRouteWaypointsDistances failed - route or routeWaypoints is null");
            }

            // Set the distance of the first waypoint as the distance to the waypoint from the 
            // departure airport
            IMainlogWaypoint lastAutoRouteWaypoint = null;
            double routeDistance = 0;

            foreach (InitialPDPRouteWaypoint routeWaypoint in routeWaypoints) {

                double autoRouteAccumulatedDistance = 0;
                IMainlogWaypoint autoRouteWaypoint = routeWaypoint.Waypoint;
                if (!string.IsNullOrEmpty(autoRouteWaypoint.AccumulatedDistance)){
                    autoRouteAccumulatedDistance = autoRouteWaypoint.AccumulatedDistance.ParsePPSDouble(); 
                }

                // A positive accumulated distance from the route takes priority and resets the
                // running total; otherwise great-circle legs are summed. For example, 0 then 40
                // then 25 gives 40 and 65.
                if (autoRouteAccumulatedDistance > 0) {
                    routeDistance = autoRouteAccumulatedDistance;

                }else if (lastAutoRouteWaypoint == null){
                    // The first waypoint without an accumulated distance is measured from the
                    // departure airport.
                    routeDistance = route.DepartureAirport.Airport.Position.CalculateDistance(autoRouteWaypoint.Position);
                } else {
                    routeDistance +=  lastAutoRouteWaypoint.Position.CalculateDistance(autoRouteWaypoint.Position);
                }

                routeWaypoint.DistanceToWaypoint = routeDistance;
                lastAutoRouteWaypoint = autoRouteWaypoint;
            }
        }


        private string CreateATCRouteToAlternate(IntermediateRoutePosition intermediateRoutePosition,
            PDPInitialRoute initialRoute) {

            string atcRouteStringToRoutePoint = string.Empty;
            try {
                atcRouteStringToRoutePoint = GetATCRouteToWaypointId(
                    intermediateRoutePosition.RoutePoint.WaypointId, initialRoute).Trim();
            }
            catch (Exception e) {
                // A failure is logged and swallowed, so the caller sees an empty string and
                // returns null.
                GetLogger().DebugFormat("Error creating route to alternate: {0}", e.ToString());
            }

            if (string.IsNullOrEmpty(atcRouteStringToRoutePoint)) {
                return atcRouteStringToRoutePoint;
            }

            if (intermediateRoutePosition != null && 
                (Math.Abs(intermediateRoutePosition.AdditionalMiles) > Double.Epsilon)) {

                clsPosition additionalPosition = new clsPosition(
                intermediateRoutePosition.Position.Latitude, intermediateRoutePosition.Position.Longitude);

                if (!atcRouteStringToRoutePoint.EndsWith(EFlightRoute.DCTString)) {
                    atcRouteStringToRoutePoint += " " + EFlightRoute.DCTString;
                }

                // Spaces are stripped from the position so that it forms a single ATC token.
                atcRouteStringToRoutePoint = string.Format("{0} {1}",
                    atcRouteStringToRoutePoint, additionalPosition.ToString(clsPosition.PositionFormats.XXXX_XXX)
                        .Replace(" ", ""));
            }

            string routeContinuationString = EFlightRoute.DCTString;
            if (m_FlightSpec.PDPRoute != null && m_FlightSpec.PDPPoint != null) {
                // The onward continuation is taken from the flight's existing PDP route; without
                // one the string simply ends with DCT.
                routeContinuationString = m_FlightSpec.PDPRoute.ATCRoute.Trim();
                // Does the route contiuation string start with the route point that is the last position on
                // the route up to the PDPpoint - if so then we need to remove it from the continuation string
                if (routeContinuationString.StartsWith(m_FlightSpec.PDPPoint.Identifier)) {
                    // Drops the leading PDP point identifier so it does not appear twice after the
                    // route-to-point text.
                    routeContinuationString =
                    routeContinuationString.Substring(m_FlightSpec.PDPPoint.Identifier.Length);
                }
            }

            // The continuation is not appended again if the string already ends with it, e.g. DCT
            // after DCT.
            if (!atcRouteStringToRoutePoint.EndsWith(routeContinuationString)) {
                atcRouteStringToRoutePoint += string.Format(" {0}", routeContinuationString);
            }
            return atcRouteStringToRoutePoint;
        }

        /// <summary>
        /// Gets the atc route to the specified waypoint id.  A DCT will be placed on the end of
        /// the ATC route string if the string is not empty and does not end with a 'DCT'
        /// </summary>
        /// <param name="waypointId">The required waypoint id</param>
        /// <returns>An atc route string</returns>
        private string GetATCRouteToWaypointId(string waypointId, PDPInitialRoute initialRoute) {

            InitialPDPRouteWaypoint rwp = initialRoute.FindWaypointByIdentifier(waypointId);

            if (rwp == null) {
                throw new Exception("Waypoint id not found in initial route waypoints");
            }

            string atcRouteToWaypointId = rwp.ATCRoute;

            // Add an additional DCT if the string does not end in a DCT
            if (!atcRouteToWaypointId.Trim().EndsWith(EFlightRoute.DCTString)) {
                atcRouteToWaypointId = atcRouteToWaypointId.Trim() + " " + EFlightRoute.DCTString;
            }


            return atcRouteToWaypointId;

        }



        private ASLog GetLogger() {
            return ASLogManager.Instance.GetLogger(typeof(PDPRouteFactory));
        }

        /// <summary>
        /// Only the first alternative is anchored by ^; the others match anywhere in the
        /// identifier.
        /// </summary>
        private static readonly Regex s_WaypointExcludeRegEx =
            new Regex(@"^(\-TOC\-)|(\-TOD\-)|(\-FC)|(ETP\-)|(E\-ENT)|(E\-EXT)",
                RegexOptions.Compiled);
    }
}
