/*
 * Translates between the route-generation model and the legacy autoroute engine, in both
 * directions. ConvertToAutorouteStartData resolves the two airports, the via and not-via points,
 * and the start and end items into a clsAutorouteStartData. ConvertToAutorouteRoute turns a legacy
 * clsRoute back into lists of AutorouteSegment. It needs that same start data, because NAT, AUSOTS
 * and PACOTS segments are expanded against its NATList, AUSOTSSRSList and PACOTSSRSList.
 * GetATCRouteFromRoute merges consecutive segments of a route's full path into an ATC route
 * string, and ConvertToRouteSegments maps segments to the output RouteSegment model. Every
 * nav-data lookup goes through the NavigationDataHelper passed to the constructor, which is the
 * only state an instance holds.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDataManager;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.AutoFastrouting.Exceptions;
using SelnoTix.Utility.AutoFastrouting.Model;
using SelnoTix.Domain.ASNAV.Entity;
using SelnoTix.Domain.Airport;
// The engine's start and end items (the model's own take the request's values).
using AutorouteStartItem = SelnoTix.Legacy.AutorouteClasses.AutorouteStartItem;
using AutorouteEndItem = SelnoTix.Legacy.AutorouteClasses.AutorouteEndItem;

namespace SelnoTix.Utility.AutoFastrouting
{
    /// <summary>
    /// Holds no state besides NavDataHelper, and its methods work only on their arguments and that
    /// helper. Airports, navaids, waypoints, SRS data and airway checks are all looked up through
    /// the helper.
    /// </summary>
    public class AutorouteConverter
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="navDataHelper">Nav data helper instance</param>
        public AutorouteConverter(NavigationDataHelper navDataHelper)
        {
            // The helper is stored as given, with no null check. ConvertPointList and
            // GetClosestNav return empty results when it is null, while the airport, SRS and NAV2
            // lookups call it directly.
            NavDataHelper = navDataHelper;
        }

        /// <summary>
        /// Helper class for getting/ handling nav data
        /// </summary>
        public NavigationDataHelper NavDataHelper { get; }

        /// <summary>
        /// Converts system Autoroute input data (RouteGenerationInput) to legacy clsAutorouteStartData
        /// </summary>
        /// <param name="inputData">System autoroute input data to be converted</param>
        /// <returns>Returns autoroute start data</returns>
        public clsAutorouteStartData ConvertToAutorouteStartData(string NavigationDatabaseConnectionString, RouteGenerationInput inputData)
        {
            // Each airport is resolved in its own try block so that the wrapping exception says
            // which end failed; the original error is kept as InnerException.
            clsAPT fromApt;
            try
            {
                // Init Departure airport
                fromApt = InitializeDepartureAirport(inputData);
            }
            catch (Exception e)
            {
                throw new Exception("Error initializing Departure Airport", e);
            }
            clsAPT toApt;
            try
            {
                // Init Destination airport
                toApt = InitializeDestinationAirport(inputData);
            }
            catch (Exception e)
            {
                throw new Exception("Error initializing Destination Airport", e);
            }

            clsAutorouteStartData startData = null;

            try
            {
                // Ensure input data is properly initialized

                _ = inputData.DepartureTime;
                // These reads and helper calls discard their results. They run each getter and
                // helper once inside this try, so a missing Flightlevel or Aircraft, or a failing
                // lookup, is wrapped as "Error creating new instance of clsAutorouteStartData"
                // before the constructor runs. The helpers are evaluated a second time in the
                // initializer below, so their nav lookups happen twice.
                _ = inputData.Flightlevel.Value;
                GetDistanceCalculationMethod(inputData.DistanceCalculationMethod);
                _ = inputData.Aircraft.AircraftType;
                _ = inputData.ShouldWeekendRoutesBeUsed;
                _ = inputData.ShouldPublishedTracksBeUsed;
                _ = inputData.ShouldLowerAirwaysBeUsedNearDestinationAirport;
                _ = inputData.MaxRouteDistanceFactor;
                Math.Round(inputData.MaxSegmentCourseDifference, 0);
                Math.Round(inputData.AutorouteStarArrivalDistance, 0);
                Math.Round(inputData.AutorouteArrivalDistance, 0);
                _ = inputData.ShouldCDR2AirwaysBeConsideredAsClosed;
                _ = inputData.ViaList;
                _ = inputData.NotViaList;
                GetAvoidFIRList(inputData);
                GetEndPointId(inputData);
                GetEndPosition(inputData);
                GetFromItem(inputData, fromApt, toApt);
                GetToItem(inputData, fromApt, toApt);
                // All three published-track switches (AUSOTS, PACOTS and opposite NAT) follow the
                // single ShouldPublishedTracksBeUsed flag, which also goes to the constructor. The
                // three distances are rounded with Math.Round's default to-even rule before the
                // int cast, so 12.5 becomes 12 and 13.5 becomes 14. Via and not-via lists go
                // through ConvertPointList, which drops points it cannot resolve.
                startData = new clsAutorouteStartData(NavigationDatabaseConnectionString, fromApt, toApt, GetDistanceCalculationMethod(inputData.DistanceCalculationMethod), inputData.Aircraft.CruiseSpeed, inputData.ShouldWeekendRoutesBeUsed, inputData.ShouldPublishedTracksBeUsed)
                {
                    STD = inputData.DepartureTime,
                    Flightlevel = inputData.Flightlevel.Value,
                    ACFTType = inputData.Aircraft.AircraftType,
                    UseAUSOTSTracks = inputData.ShouldPublishedTracksBeUsed,
                    UsePACOTSTracks = inputData.ShouldPublishedTracksBeUsed,
                    UseOppositeNATTracks = inputData.ShouldPublishedTracksBeUsed,
                    UseLowerAwysNearDest = inputData.ShouldLowerAirwaysBeUsedNearDestinationAirport,
                    MaxRouteDistFactor = inputData.MaxRouteDistanceFactor,
                    MaxCourseDiff = (int)Math.Round(inputData.MaxSegmentCourseDifference, 0),
                    StarArrDist = (int)Math.Round(inputData.AutorouteStarArrivalDistance, 0),
                    ArrDist = (int)Math.Round(inputData.AutorouteArrivalDistance, 0),
                    CDR2Closed = inputData.ShouldCDR2AirwaysBeConsideredAsClosed,
                    ViaList = ConvertPointList(inputData.ViaList, fromApt, toApt),
                    NotViaList = ConvertPointList(inputData.NotViaList, fromApt, toApt),
                    AvoidFIR = GetAvoidFIRList(inputData),
                    EndPointID = GetEndPointId(inputData),
                    EndPosition = GetEndPosition(inputData),
                    FromItem = GetFromItem(inputData, fromApt, toApt),
                    ToItem = GetToItem(inputData, fromApt, toApt),
                    AllowReturningPseudoWaypoints = inputData.AllowReturningPseudoWaypoints,
                    ForceUsingOTS = inputData.ForceUsingOTS
                };
            }
            catch (Exception e)
            {
                throw new Exception("Error creating new instance of clsAutorouteStartData", e);
            }

            return startData;
        }

        /// <summary>
        /// Resolves each requested point against the nav database through ConvertPoint. It returns
        /// an empty list, never null, when the input or NavDataHelper is null.
        /// </summary>
        private List<IPoint> ConvertPointList(IEnumerable<Point> inputDataViaList, clsAPT departureAirport, clsAPT destinationAirport)
        {
            var retval = new List<IPoint>();

            if (inputDataViaList == null || NavDataHelper == null)
            {
                return retval;
            }

            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteConverter));
            logger.DebugFormat("Converting {0} points in pointlist", inputDataViaList.Count());

            foreach (Point point in inputDataViaList)
            {
                // Null entries and points that ConvertPoint cannot resolve are skipped without
                // error. The result keeps the input order and can be shorter than the input.
                if (point == null)
                {
                    continue;
                }

                IPoint convertedPoint = ConvertPoint(point, departureAirport, destinationAirport);
                if (convertedPoint != null)
                {
                    retval.Add(convertedPoint);
                }
            }

            logger.DebugFormat("{0} points in pointlist converted", retval.Count());

            return retval;
        }

        /// <summary>
        /// Picks one nav-database point for a requested identifier. No match gives null, one match
        /// is returned as is, and when several points share the identifier a distance rule decides
        /// between them.
        /// </summary>
        private IPoint ConvertPoint(Point point, clsAPT departureAirport, clsAPT destinationAirport)
        {
            // The whole nav list is loaded on every call and filtered by exact, case-sensitive
            // string equality on Identifier.
            List<IPoint> points = NavDataHelper.LoadAllNAVFromSQL(false).Where(n => n.Identifier == point.PointIdentifier).ToList();
            if (!points.Any())
            {
                return null;
            }

            if (points.Count > 1)
            {
                if (point.PointPosition == null)
                {
                    // With no position to compare against, the candidate with the smallest sum of
                    // great-circle distances to both airports wins. For example, a point 100 NM
                    // from departure and 900 NM from destination (sum 1000) beats a namesake at 50
                    // and 1200 (sum 1250), which favours points near the route's corridor.
                    return points.OrderBy(n => CalculateDistance(departureAirport.Position, n.Position) + CalculateDistance(destinationAirport.Position, n.Position)).FirstOrDefault();
                }

                var referencePosition = new ASSphereCoord2D(point.PointPosition.Latitude, point.PointPosition.Longitude);
                // When the request carries a position, the namesake nearest to that position is
                // taken instead.
                return points.OrderBy(n => CalculateDistance(referencePosition, n.Position)).FirstOrDefault();
            }

            return points.FirstOrDefault();
        }

        /// <summary>
        /// Converts legacy clsRoute to new autoroute object
        /// </summary>
        /// <param name="route">Route to be converted</param>
        /// <param name="startData">Start data to process route</param>
        /// <returns>Returns converted object - null if origina was null</returns>
        public AutorouteRoute ConvertToAutorouteRoute(clsRoute route, clsAutorouteStartData startData)
        {
            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteConverter));
            AutorouteRoute retval = null;

            // A null route or a null segment list yields null rather than an empty AutorouteRoute,
            // so callers must check the result.
            if (route == null)
            {
                logger.Debug("route is null");
                return retval;
            }

            if (route.RouteSegments == null)
            {
                logger.Debug("route - routesegments is null");
                return retval;
            }

            logger.DebugFormat("route has {0} routesegments", route.RouteSegments.Count);

            logger.Debug("Getting departure airport");
            IAirport depAirport = GetAirport(route.Adep);
            logger.Debug("Getting destination airport");
            IAirport destAirport = GetAirport(route.Dest);
            logger.Debug("Creating AutorouteRoute object");
            // StartPath is built from RouteStart and RoutePath from RouteSegments. Both go through
            // GetRoutePath with the start data, so track segments are expanded using its track
            // lists.
            retval = new AutorouteRoute(depAirport, destAirport)
            {
                StartPath = GetRoutePath(route.RouteStart, startData),
                RoutePath = GetRoutePath(route.RouteSegments, startData)
            };

            return retval;
        }

        #region Calculate distances

        /// <summary>
        /// Checks the points and their positions and throws a plain Exception on either null before
        /// measuring. The SRS expansion uses this overload to add leg distances.
        /// </summary>
        private SelnoTix.Utility.ASUnits.Length.ASLength CalculateDistance(IPoint fromPoint, IPoint toPoint)
        {
            if (fromPoint == null || toPoint == null)
            {
                throw new Exception("FromPoint or ToPoint is missing - Distance can't be calculated");
            }

            if (fromPoint.Position == null || toPoint.Position == null)
            {
                throw new Exception("FromPoint.Position or ToPoint.Position is missing - Distance can't be calculated");
            }

            return CalculateDistance(fromPoint.Position, toPoint.Position);
        }

        private SelnoTix.Utility.ASUnits.Length.ASLength CalculateDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition)
        {
            if (fromPosition == null || toPosition == null)
            {
                throw new Exception("FromPosition or ToPosition is missing - Distance can't be calculated");
            }

            // Both ends are converted to clsPosition so that the legacy GCDistanceTo computes a
            // great-circle distance, and the raw number is wrapped in an ASLength as nautical
            // miles.
            var fromCoord = new clsPosition(fromPosition.Latitude, fromPosition.Longitude);
            var toCoord = new clsPosition(toPosition.Latitude, toPosition.Longitude);
            return
                SelnoTix.Utility.ASUnits.Length.ASLength.Create(new SelnoTix.Utility.ASUnits.Length.NauticalMile(),
                    fromCoord.GCDistanceTo(toCoord));
        }

        #endregion Calculate distances

        #region Initialize airports

        /// <summary>
        /// A user-defined departure takes precedence over the ICAO code. Only the ICAO path can
        /// fail with "return value is null", and ConvertToAutorouteStartData wraps that error
        /// again.
        /// </summary>
        private clsAPT InitializeDepartureAirport(RouteGenerationInput inputData)
        {
            if (inputData.IsDepartureAirportUserDefined)
            {
                return GetUserAirport(inputData.UserDefinedDepartureAirport);
            }

            clsAPT departureAirport = NavDataHelper.FindApt(inputData.DepartureAirportIcao);
            if (departureAirport == null)
            {
                throw new Exception("Error initializing Departure airport - return value is null");
            }
            return departureAirport;
        }

        /// <summary>
        /// Mirrors InitializeDepartureAirport for the destination: a user-defined airport first,
        /// otherwise an ICAO lookup that throws when nothing is found.
        /// </summary>
        private clsAPT InitializeDestinationAirport(RouteGenerationInput inputData)
        {
            if (inputData.IsDestinationAirportUserDefined)
            {
                return GetUserAirport(inputData.UserDefinedDestinationAirport);
            }

            clsAPT destinationAirport = NavDataHelper.FindApt(inputData.DestinationAirportIcao);
            if (destinationAirport == null)
            {
                throw new Exception("Error initializing Destination airport - return value is null");
            }
            return destinationAirport;
        }

        /// <summary>
        /// Copies a model UserAirport into the legacy clsUserAptData. The variation goes into the
        /// var field, and the longest runway is rounded to a whole number with to-even rounding, so
        /// 2500.5 becomes 2500 and 2501.5 becomes 2502.
        /// </summary>
        private clsUserAptData GetUserAirport(UserAirport autorouteUserAirport)
        {
            var userAirport = new clsUserAptData();
            userAirport.Id = autorouteUserAirport.Identifier;
            userAirport.Position = new clsPosition(autorouteUserAirport.Position.Latitude, autorouteUserAirport.Position.Longitude);
            userAirport.var = autorouteUserAirport.Variation;
            userAirport.RwyL = (int)Math.Round(autorouteUserAirport.LongestRunwayLength, 0);
            userAirport.Iata = autorouteUserAirport.Iata;
            return userAirport;
        }

        #endregion Initialize airports

        #region Generate routes

        /// <summary>
        /// Maps a legacy airport back to a domain IAirport. A null input gives null, and an Id
        /// found in the database returns that record.
        /// </summary>
        private IAirport GetAirport(clsAPT airportItem)
        {
            if (airportItem == null)
            {
                return null;
            }

            EAirport retval = NavDataHelper.FindAirport(airportItem.Id);
            if (retval == null)
            {
                // An airport not in the database, such as a user airport, is rebuilt as an
                // EUserAirport of type User with point id -1. Its FIR is passed for both FIR
                // arguments and its variation as text.
                return new EUserAirport(new EPoint(-1, airportItem.Position.Latitude,
                                                              airportItem.Position.Longitude,
                                                              airportItem.FIR, airportItem.FIR,
                                                              airportItem.Id, string.Empty, airportItem.var.ToString(),
                                                              string.Empty, airportItem.Name), false, "0",
                    AirportTypeEnum.User, "0", false, string.Empty);
            }

            return retval;
        }

        /// <summary>
        /// Converts legacy segments to AutorouteSegment in order. NAT, AUSOTS and PACOTS segments
        /// may expand into several segments; every other type maps one to one. An empty or null
        /// input returns an empty list.
        /// </summary>
        private List<AutorouteSegment> GetRoutePath(List<clsAutoRouteSegment> routeSegments, clsAutorouteStartData startData)
        {
            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteConverter));
            logger.Debug("Getting RoutePath");
            var retval = new List<AutorouteSegment>();
            if (routeSegments == null || !routeSegments.Any())
            {
                logger.Debug("No routesegments found - returning empty list");
                return retval;
            }

            logger.Debug("Iterating through routesegments");
            foreach (clsAutoRouteSegment routeSegment in routeSegments)
            {
                if (routeSegment == null)
                {
                    continue;
                }

                // NAT TRACK
                if (routeSegment.Type == ASType.NAT)
                {
                    // The track segment is replaced by all segments of its matched track, or by a
                    // single fallback segment when no track matches.
                    foreach (AutorouteSegment tempSegment in GetRouteSegments(routeSegment, startData))
                    {
                        // Any produced segment lacking a FromPoint or ToPoint is dropped, for
                        // example when a track point's identifier has no waypoint in the database.
                        if (tempSegment == null || tempSegment.FromPoint == null || tempSegment.ToPoint == null)
                        {
                            continue;
                        }

                        retval.Add(tempSegment);
                    }

                    continue;
                }

                // AUSOTS TRACK
                if (routeSegment.Type == ASType.AUSOTS)
                {
                    foreach (AutorouteSegment tempSegment in GetRouteSegments(routeSegment, startData))
                    {
                        if (tempSegment == null || tempSegment.FromPoint == null || tempSegment.ToPoint == null)
                        {
                            continue;
                        }

                        retval.Add(tempSegment);
                    }
                    continue;
                }

                // PACOTS SEGMENT
                if (routeSegment.Type == ASType.PACOTS)
                {
                    foreach (AutorouteSegment tempSegment in GetRouteSegments(routeSegment, startData))
                    {
                        if (tempSegment == null || tempSegment.FromPoint == null || tempSegment.ToPoint == null)
                        {
                            continue;
                        }

                        retval.Add(tempSegment);
                    }
                    continue;
                }

                // all other parts of the route
                AutorouteSegment ar = GetRouteSegment(routeSegment);
                // The same endpoint rule applies to ordinary segments, so a legacy segment with a
                // null point never reaches the path.
                if (ar == null || ar.FromPoint == null || ar.ToPoint == null)
                {
                    continue;
                }

                retval.Add(ar);
            }

            logger.Debug("Returning RoutePath");
            return retval;
        }

        /// <summary>
        /// Copies a legacy segment one to one. Its points are reused as they are, and Dist is taken
        /// as nautical miles.
        /// </summary>
        private AutorouteSegment GetRouteSegment(clsAutoRouteSegment routeSegment)
        {
            if (routeSegment == null)
            {
                return null;
            }

            // ConnectionType is derived from the legacy type; for example, SID becomes SRS and any
            // unmapped type becomes DCT.
            return new AutorouteSegment
            {
                Flightlevel = routeSegment.Flightlevel,
                FromPoint = routeSegment.FromPoint,
                ToPoint = routeSegment.ToPoint,
                Connection = routeSegment.Airway,
                ConnectionType = GetConnectionTypeFromAirwayAndType(routeSegment.Airway, routeSegment.Type),
                IsArrivalRoute = routeSegment.IsArrivalRoute,
                Distance = SelnoTix.Utility.ASUnits.Length.ASLength.Create(new SelnoTix.Utility.ASUnits.Length.NauticalMile(), routeSegment.Dist)
            };
        }

        /// <summary>
        /// Expands one track segment. It looks for a published track in the start data whose first
        /// and last point identifiers equal the segment's endpoints, and emits the track's legs.
        /// Without a match it falls back to one segment between the endpoints.
        /// </summary>
        private List<AutorouteSegment> GetRouteSegments(clsAutoRouteSegment routeSegment, clsAutorouteStartData startData)
        {
            var retval = new List<AutorouteSegment>();
            // Segment types other than NAT, AUSOTS and PACOTS produce an empty list, which
            // GetRoutePath never requests.
            if (routeSegment == null || ((routeSegment.Type != ASType.NAT) && (routeSegment.Type != ASType.AUSOTS) && (routeSegment.Type != ASType.PACOTS)))
            {
                return retval;
            }

            // NAT
            if (routeSegment.Type == ASType.NAT)
            {
                // Reads startData.NATList.Count for the log, so the start data and its NAT list
                // must be non-null whenever a NAT segment is present.
                ASLogManager.Instance.GetLogger(typeof(AutorouteConverter)).DebugFormat(
                    "Processing route segment - NATList.count: {0}", startData.NATList.Count);
                clsNATData natTrack = GetNatTrack(
                    startData.NATList, routeSegment.FromPoint.Identifier, routeSegment.ToPoint.Identifier);
                if (natTrack != null)
                {
                    return GetRouteSegmentsFromNatTrack(natTrack, routeSegment.Flightlevel);
                }

                // The fallback segment reloads both endpoints by numeric Id through
                // GetNAVFromNAV2ByPointId and leaves Distance unset.
                var tempSegment = new AutorouteSegment
                {
                    Flightlevel = routeSegment.Flightlevel,
                    FromPoint = NavDataHelper.GetNAVFromNAV2ByPointId(routeSegment.FromPoint.Id),
                    ToPoint = NavDataHelper.GetNAVFromNAV2ByPointId(routeSegment.ToPoint.Id),
                    Connection = routeSegment.Airway,
                    ConnectionType =
                        GetConnectionTypeFromAirwayAndType(routeSegment.Airway, routeSegment.Type),
                    IsArrivalRoute = routeSegment.IsArrivalRoute
                };
                retval.Add(tempSegment);
                return retval;
            }

            // AUSOTS
            if (routeSegment.Type == ASType.AUSOTS)
            {
                ASLogManager.Instance.GetLogger(typeof(AutorouteConverter)).DebugFormat(
                    "Processing route segment - AUSOTSSRSList.count: {0}", startData.AUSOTSSRSList.Count);
                clsSRSData ausotsTrack = GetAusotsTrack(
                    startData.AUSOTSSRSList, routeSegment.FromPoint.Identifier, routeSegment.ToPoint.Identifier);
                if (ausotsTrack != null)
                {
                    return GetRouteSegmentsFromSRSData(ausotsTrack, routeSegment.Flightlevel, RouteConnectionType.OTS);
                }
                // In the AUSOTS fallback, GetConnectionTypeFromAirwayAndType has no AUSOTS case,
                // so the connection type comes out as DCT, unlike the NAT fallback, which gets
                // OTS.
                var tempSegment = new AutorouteSegment
                {
                    Flightlevel = routeSegment.Flightlevel,
                    FromPoint = NavDataHelper.GetNAVFromNAV2ByPointId(routeSegment.FromPoint.Id),
                    ToPoint = NavDataHelper.GetNAVFromNAV2ByPointId(routeSegment.ToPoint.Id),
                    Connection = routeSegment.Airway,
                    ConnectionType =
                        GetConnectionTypeFromAirwayAndType(routeSegment.Airway, routeSegment.Type),
                    IsArrivalRoute = routeSegment.IsArrivalRoute
                };
                retval.Add(tempSegment);
                return retval;
            }

            // PACOTS
            if (routeSegment.Type == ASType.PACOTS)
            {
                ASLogManager.Instance.GetLogger(typeof(AutorouteConverter)).DebugFormat(
                    "Processing route segment - PACOTSSSRSList.count: {0}", startData.PACOTSSRSList.Count);
                clsSRSData pacotsTrack = GetPacotsTrack(
                    startData.PACOTSSRSList, routeSegment.FromPoint.Identifier, routeSegment.ToPoint.Identifier);
                if (pacotsTrack != null)
                {
                    // PACOTS tracks share the SRS-based expansion with AUSOTS and are marked OTS;
                    // the PACOTS fallback also ends up DCT.
                    return GetRouteSegmentsFromSRSData(pacotsTrack, routeSegment.Flightlevel, RouteConnectionType.OTS);
                }
                var tempSegment = new AutorouteSegment
                {
                    Flightlevel = routeSegment.Flightlevel,
                    FromPoint = NavDataHelper.GetNAVFromNAV2ByPointId(routeSegment.FromPoint.Id),
                    ToPoint = NavDataHelper.GetNAVFromNAV2ByPointId(routeSegment.ToPoint.Id),
                    Connection = routeSegment.Airway,
                    ConnectionType =
                        GetConnectionTypeFromAirwayAndType(routeSegment.Airway, routeSegment.Type),
                    IsArrivalRoute = routeSegment.IsArrivalRoute
                };
                retval.Add(tempSegment);
                return retval;
            }

            return retval;
        }

        /// <summary>
        /// Turns a NAT track's ordered point list into consecutive legs, so a track of 4 points
        /// gives 3 segments and a track with 0 or 1 point gives none. Every leg uses the track ID
        /// as Connection, is typed OTS and has no Distance.
        /// </summary>
        private List<AutorouteSegment> GetRouteSegmentsFromNatTrack(clsNATData natTrack, int flightLevel)
        {
            var retval = new List<AutorouteSegment>();
            if (natTrack == null)
            {
                return retval;
            }

            clsNATData.clsNATPoint tempPoint = null;

            // tempPoint holds the previous point, so a leg is emitted only from the second point
            // on. Each end is resolved through GetClosestNav, which returns null when no waypoint
            // matches; GetRoutePath then discards that leg.
            foreach (clsNATData.clsNATPoint point in natTrack.NATPoints)
            {
                if (tempPoint != null)
                {
                    var tempSegment = new AutorouteSegment
                    {
                        Flightlevel = flightLevel,
                        FromPoint = GetClosestNav(tempPoint.ID, tempPoint.Position),
                        ToPoint = GetClosestNav(point.ID, point.Position),
                        Connection = natTrack.ID,
                        ConnectionType = RouteConnectionType.OTS,
                        IsArrivalRoute = false
                    };
                    retval.Add(tempSegment);
                }
                tempPoint = point;
            }

            return retval;
        }

        /// <summary>
        /// Works like GetRouteSegmentsFromNatTrack for SRS-shaped tracks (AUSOTS and PACOTS). It
        /// uses srsData.Identifier as Connection and the caller's connectionType for every leg.
        /// </summary>
        private List<AutorouteSegment> GetRouteSegmentsFromSRSData(clsSRSData srsData, int flightLevel, RouteConnectionType connectionType)
        {
            var retval = new List<AutorouteSegment>();
            if (srsData == null)
            {
                return retval;
            }

            clsSRSData.clsSRSPoint tempPoint = null;

            foreach (clsSRSData.clsSRSPoint point in srsData.SRSPoints)
            {
                if (tempPoint != null)
                {
                    var tempSegment = new AutorouteSegment
                    {
                        Flightlevel = flightLevel,
                        FromPoint = GetClosestNav(tempPoint.ID, tempPoint.Position),
                        ToPoint = GetClosestNav(point.ID, point.Position),
                        Connection = srsData.Identifier,
                        ConnectionType = connectionType,
                        IsArrivalRoute = false
                    };
                    retval.Add(tempSegment);
                }
                tempPoint = point;
            }

            return retval;
        }

        /// <summary>
        /// Resolves a track point by identifier, choosing among namesakes the waypoint nearest to
        /// the given position. It returns null on a null helper, an empty identifier, a null
        /// position or no match.
        /// </summary>
        private IPoint GetClosestNav(string pointIdentifier, clsPosition position)
        {
            if (NavDataHelper == null || string.IsNullOrEmpty(pointIdentifier) || position == null)
            {
                return null;
            }

            // Loads all waypoints on each call and orders every namesake by raw great-circle
            // distance to the track position; FirstOrDefault takes the closest.
            return (from waypoint in NavDataHelper.GetAllWaypoints(true)
                    where (waypoint.Identifier == pointIdentifier)
                    orderby (CalculateDistance(position, waypoint.Position))
                    select waypoint).FirstOrDefault();
        }

        /// <summary>
        /// Returns the bare great-circle number without unit wrapping or null checks; it serves
        /// only as a sort key in GetClosestNav.
        /// </summary>
        private double CalculateDistance(clsPosition fromPosition, ISphericalCoordinate toPosition)
        {
            var toPositionGeo = new clsPosition(toPosition.Latitude, toPosition.Longitude);
            return fromPosition.GCDistanceTo(toPositionGeo);
        }

        /// <summary>
        /// Returns the first track, in list order, whose endpoints match; later tracks with the
        /// same endpoints are never considered.
        /// </summary>
        private clsNATData GetNatTrack(List<clsNATData> natList, string startPointIdentifier, string endPointIdentifier)
        {
            if (natList == null || !natList.Any())
            {
                return null;
            }

            foreach (clsNATData tempNatTrack in natList)
            {
                if (DoesNatTrackMatchStartEndPoint(tempNatTrack, startPointIdentifier, endPointIdentifier))
                {
                    return tempNatTrack;
                }
            }

            return null;
        }

        /// <summary>
        /// A track matches only when its first point ID equals the start identifier and its last
        /// point ID equals the end identifier. Empty or null point lists, or null end entries,
        /// never match.
        /// </summary>
        private bool DoesNatTrackMatchStartEndPoint(clsNATData natData, string startPointIdentifier, string endPointIdentifier)
        {
            if (natData == null || natData.NATPoints == null || !natData.NATPoints.Any())
            {
                return false;
            }

            clsNATData.clsNATPoint firstPoint = natData.NATPoints.FirstOrDefault();
            clsNATData.clsNATPoint lastPoint = natData.NATPoints.LastOrDefault();

            if (firstPoint == null || lastPoint == null)
            {
                return false;
            }

            return (firstPoint.ID == startPointIdentifier) && (lastPoint.ID == endPointIdentifier);
        }

        /// <summary>
        /// Same first-match search as GetNatTrack, over AUSOTS SRS data.
        /// </summary>
        private clsSRSData GetAusotsTrack(List<clsSRSData> ausotsList, string startPointIdentifier, string endPointIdentifier)
        {
            if (ausotsList == null || !ausotsList.Any())
            {
                return null;
            }

            foreach (clsSRSData tempAUSOTSTrack in ausotsList)
            {
                if (DoesAusotsTrackMatchStartEndPoint(tempAUSOTSTrack, startPointIdentifier, endPointIdentifier))
                {
                    return tempAUSOTSTrack;
                }
            }

            return null;
        }

        /// <summary>
        /// First and Last cannot throw here because of the Any check above; the null test only
        /// rejects null entries at either end.
        /// </summary>
        private bool DoesAusotsTrackMatchStartEndPoint(clsSRSData ausotsData, string startPointIdentifier, string endPointIdentifier)
        {
            if (ausotsData == null || ausotsData.SRSPoints == null || !ausotsData.SRSPoints.Any())
            {
                return false;
            }

            clsSRSData.clsSRSPoint firstPoint = ausotsData.SRSPoints.First();
            clsSRSData.clsSRSPoint lastPoint = ausotsData.SRSPoints.Last();

            if (firstPoint == null || lastPoint == null)
            {
                return false;
            }

            return (firstPoint.ID == startPointIdentifier) && (lastPoint.ID == endPointIdentifier);
        }

        /// <summary>
        /// Same first-match search as GetNatTrack, over PACOTS SRS data.
        /// </summary>
        private clsSRSData GetPacotsTrack(List<clsSRSData> pacotsList, string startPointIdentifier, string endPointIdentifier)
        {
            if (pacotsList == null || !pacotsList.Any())
            {
                return null;
            }

            foreach (clsSRSData tempPACOTSTrack in pacotsList)
            {
                if (DoesPacotsTrackMatchStartEndPoint(tempPACOTSTrack, startPointIdentifier, endPointIdentifier))
                {
                    return tempPACOTSTrack;
                }
            }

            return null;
        }

        /// <summary>
        /// Same endpoint rule as DoesAusotsTrackMatchStartEndPoint, applied to PACOTS data.
        /// </summary>
        private bool DoesPacotsTrackMatchStartEndPoint(clsSRSData pacotsData, string startPointIdentifier, string endPointIdentifier)
        {
            if (pacotsData == null || pacotsData.SRSPoints == null || !pacotsData.SRSPoints.Any())
            {
                return false;
            }

            clsSRSData.clsSRSPoint firstPoint = pacotsData.SRSPoints.First();
            clsSRSData.clsSRSPoint lastPoint = pacotsData.SRSPoints.Last();

            if (firstPoint == null || lastPoint == null)
            {
                return false;
            }

            return (firstPoint.ID == startPointIdentifier) && (lastPoint.ID == endPointIdentifier);
        }

        /// <summary>
        /// Maps the legacy segment type to a connection type. DCT gives DCT, Airway gives Airway,
        /// NAT gives OTS and SID gives SRS; every other type, including AUSOTS and PACOTS, falls
        /// through to DCT.
        /// </summary>
        private RouteConnectionType GetConnectionTypeFromAirwayAndType(string airway, ASType type)
        {
            if (type == ASType.DCT)
            {
                return RouteConnectionType.DCT;
            }

            if (type == ASType.Airway)
            {
                return RouteConnectionType.Airway;
            }

            if (type == ASType.NAT)
            {
                return RouteConnectionType.OTS;
            }

            if (type == ASType.SID)
            {
                return RouteConnectionType.SRS;
            }

            return RouteConnectionType.DCT;
        }

        #endregion Generate routes

        /// <summary>
        /// TrueDistance selects the engine's LOP method; every other value, including any added
        /// later to the enum, selects Mixed.
        /// </summary>
        private AutorouteCalcMethod GetDistanceCalculationMethod(DistanceCalculationMethod distanceCalculationMethod)
        {
            AutorouteCalcMethod retval = AutorouteCalcMethod.Mixed;

            switch (distanceCalculationMethod)
            {
                case Model.DistanceCalculationMethod.TrueDistance:
                    retval = AutorouteCalcMethod.LOP;
                    break;

                default:
                    retval = AutorouteCalcMethod.Mixed;
                    break;
            }

            return retval;
        }

        /// <summary>
        /// Joins the FIR identifiers between slashes with a slash at each end, so FIRs "A" and "B"
        /// give "/A/B/". A null input, a null list or an empty list gives an empty string.
        /// </summary>
        private string GetAvoidFIRList(RouteGenerationInput inputData)
        {
            if (inputData == null || inputData.AvoidFIRList == null || !inputData.AvoidFIRList.Any())
            {
                return String.Empty;
            }

            return String.Format("/{0}/", string.Join("/", inputData.AvoidFIRList.Select(f => f.Identifier).ToList()));
        }

        /// <summary>
        /// Builds the engine's start item from the request's FromPoint. It returns null when no
        /// usable point is given, a user waypoint when the point is user-defined, and otherwise a
        /// navaid resolved through ConvertPoint.
        /// </summary>
        private AutorouteStartItem GetFromItem(RouteGenerationInput inputData, clsAPT departureAirport, clsAPT destinationAirport)
        {
            // && binds tighter than ||, so the last two tests act together: a position whose
            // latitude and longitude are both within Double.Epsilon of zero counts as "no point".
            // A point on the equator with a non-zero longitude still passes.
            if (inputData == null || inputData.FromPoint == null || inputData.FromPoint.PointPosition == null || Math.Abs(inputData.FromPoint.PointPosition.Latitude) < Double.Epsilon && Math.Abs(inputData.FromPoint.PointPosition.Longitude) < Double.Epsilon)
            {
                return null;
            }

            if (inputData.FromPoint.IsUserDefined)
            {
                Point fromPoint = inputData.FromPoint;
                // The user waypoint takes its FIR identifier for both FIR arguments and leaves the
                // three middle text fields empty.
                return new AutorouteStartItem(new EUserWaypoint(new EPoint(fromPoint.PointId, fromPoint.PointPosition.Latitude, fromPoint.PointPosition.Longitude, fromPoint.PointFIRIdentifier, fromPoint.PointFIRIdentifier, fromPoint.PointIdentifier, "", "", "", fromPoint.Name), "U", 6))
                {
                    Type = AutorouteItemType.User
                };
            }

            // ConvertPoint returns null for an unknown identifier, and the navaid item is still
            // built around that null.
            return new AutorouteStartItem(ConvertPoint(inputData.FromPoint, departureAirport, destinationAirport))
            {
                Type = AutorouteItemType.Navaid
            };
        }

        /// <summary>
        /// Same rules as GetFromItem, applied to the request's ToPoint and producing the engine's
        /// end item.
        /// </summary>
        private AutorouteEndItem GetToItem(RouteGenerationInput inputData, clsAPT departureAirport, clsAPT destinationAirport)
        {
            if (inputData == null || inputData.ToPoint == null || inputData.ToPoint.PointPosition == null || Math.Abs(inputData.ToPoint.PointPosition.Latitude) < Double.Epsilon && Math.Abs(inputData.ToPoint.PointPosition.Longitude) < Double.Epsilon)
            {
                return null;
            }

            if (inputData.ToPoint.IsUserDefined)
            {
                Point fromPoint = inputData.ToPoint;
                return new AutorouteEndItem(new EUserWaypoint(new EPoint(fromPoint.PointId, fromPoint.PointPosition.Latitude, fromPoint.PointPosition.Longitude, fromPoint.PointFIRIdentifier, fromPoint.PointFIRIdentifier, fromPoint.PointIdentifier, "", "", "", fromPoint.Name), "U", 6))
                {
                    Type = AutorouteItemType.User
                };
            }

            return new AutorouteEndItem(ConvertPoint(inputData.ToPoint, departureAirport, destinationAirport))
            {
                Type = AutorouteItemType.Navaid
            };
        }

        /// <summary>
        /// Uses the same zero-position test as GetFromItem, so an EndPoint at 0,0 produces no end
        /// position.
        /// </summary>
        private clsPosition GetEndPosition(RouteGenerationInput inputData)
        {
            if (inputData == null || inputData.EndPoint == null || inputData.EndPoint.PointPosition == null || Math.Abs(inputData.EndPoint.PointPosition.Latitude) < Double.Epsilon && Math.Abs(inputData.EndPoint.PointPosition.Longitude) < Double.Epsilon)
            {
                return null;
            }

            return new clsPosition(inputData.EndPoint.PointPosition.Latitude, inputData.EndPoint.PointPosition.Longitude);
        }

        /// <summary>
        /// Depends only on the identifier, not on the position test, so EndPointID can be set while
        /// EndPosition is null.
        /// </summary>
        private string GetEndPointId(RouteGenerationInput inputData)
        {
            if (inputData == null || inputData.EndPoint == null || string.IsNullOrEmpty(inputData.EndPoint.PointIdentifier))
            {
                return string.Empty;
            }

            return inputData.EndPoint.PointIdentifier;
        }

        /// <summary>
        /// Builds the ATC route string from route.FullPath. Segments are merged where they share a
        /// non-DCT, non-OTS connection, printed as "FROM CONN TO CONN TO ...", and then stripped of
        /// the airports and of a DCT at either end. For example, EDDF-A DCT, A-B UL1, B-C UL1,
        /// C-EGLL DCT prints as "EDDF DCT A UL1 C DCT EGLL " and ends as "A UL1 C". A null or empty
        /// path gives an empty string.
        /// </summary>
        public string GetATCRouteFromRoute(AutorouteRoute route)
        {
            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteConverter));
            if (route == null || route.FullPath == null || !route.FullPath.Any())
            {
                logger.DebugFormat("Route or FullPath of route is missing");
                return string.Empty;
            }

            var routeItems = new List<AutorouteSegment>();
            foreach (AutorouteSegment segment in route.FullPath)
            {
                // The route works on clones because merging reassigns ToPoint on the last item,
                // which would otherwise change the caller's FullPath segments.
                AutorouteSegment tempSegment = CreateClone(segment);
                if (!routeItems.Any())
                {
                    logger.DebugFormat("Add segment to route");
                    AddSegmentToRoute(routeItems, tempSegment);
                    continue;
                }

                // The path must be continuous: each segment has to start where the previous item
                // ended, compared by identifier, or the whole call throws. After an SRS expansion,
                // the previous item is the last expanded leg.
                if (routeItems.Last().ToPoint.Identifier != tempSegment.FromPoint.Identifier)
                {
                    throw new Exception("ToPoint identifier of last item in route items is different from FromPoint identifier of segment being processed");
                }

                // A merged segment only moves the end point forward, so A-B UL1 followed by B-C
                // UL1 becomes one item A-C UL1 and B is not printed.
                if (AreSegmentsConnected(routeItems.Last(), tempSegment))
                {
                    logger.DebugFormat("Segments are connected - update last routeitem");
                    routeItems.Last().ToPoint = tempSegment.ToPoint;
                    continue;
                }

                logger.DebugFormat("Segments are not connected - add segment to route");
                AddSegmentToRoute(routeItems, tempSegment);
            }

            logger.DebugFormat("Route items complete - generating string");
            var sb = new StringBuilder();
            // Only the first item prints its from-point; every later item starts at the previous
            // item's end point, which the continuity check guarantees.
            foreach (AutorouteSegment item in routeItems)
            {
                if (sb.Length == 0)
                {
                    AppendString(sb, item.FromPoint.Identifier, item.ConnectionType, item.Connection, item.ToPoint.Identifier);
                }
                else
                {
                    AppendString(sb, null, item.ConnectionType, item.Connection, item.ToPoint.Identifier);
                }
            }

            logger.DebugFormat("ATC string generated - removing ADEP and DEST");
            // The airport identifiers are cut first, so that the DCT they leave behind ends up at
            // the edges for the second step to strip.
            string retval = RemoveDepDestFromATCString(sb.ToString(), route);
            retval = RemoveDCTFromStartEndOfATCString(retval);
            return retval;
        }

        /// <summary>
        /// Needs route.DepartureAirport and route.DestinationAirport to be non-null whenever the
        /// string is non-empty, and compares their identifiers as plain prefix and suffix text.
        /// </summary>
        private string RemoveDepDestFromATCString(string atcRoute, AutorouteRoute route)
        {
            string retval = atcRoute;
            if (string.IsNullOrEmpty(retval))
            {
                return retval;
            }

            // Drops the leading departure identifier, e.g. "EDDF DCT X" becomes "X" after trimming
            // "EDDF" and the leading "DCT".
            if (retval.StartsWith(route.DepartureAirport.Identifier))
            {
                retval = retval.Substring(route.DepartureAirport.Identifier.Length).Trim();
            }

            // Drops the trailing destination identifier when the string ends with it.
            if (!string.IsNullOrEmpty(retval) && retval.EndsWith(route.DestinationAirport.Identifier))
            {
                retval = retval.Substring(0, retval.Length - route.DestinationAirport.Identifier.Length).Trim();
            }

            return retval;
        }

        /// <summary>
        /// Removes a three-letter "DCT" token from the start and the end of the string. For
        /// example, "DCT A UL1 C DCT" becomes " A UL1 C DCT", then " A UL1 C ", and after trimming
        /// "A UL1 C".
        /// </summary>
        private string RemoveDCTFromStartEndOfATCString(string atcRoute)
        {
            string retval = atcRoute;
            if (string.IsNullOrEmpty(retval))
            {
                return retval;
            }

            // A route that is only "DCT", such as a direct flight once the airports are gone, is
            // returned as is rather than emptied.
            if (retval == "DCT")
            {
                return retval;
            }

            if (retval.StartsWith("DCT"))
            {
                retval = retval.Substring(3);
            }

            // Checked again after the leading cut, so "DCT DCT" stops at one remaining "DCT"
            // instead of stripping it too.
            if (retval == "DCT")
            {
                return retval;
            }

            if (retval.EndsWith("DCT"))
            {
                retval = retval.Substring(0, retval.Length - 3);
            }

            return retval.Trim();
        }

        /// <summary>
        /// Two consecutive segments merge only when they have the same connection type and the same
        /// connection name. DCT and OTS segments are never merged, so every one of their points
        /// stays in the ATC string.
        /// </summary>
        private bool AreSegmentsConnected(AutorouteSegment fromSegment, AutorouteSegment toSegment)
        {
            if (fromSegment == null || toSegment == null)
            {
                return false;
            }

            // DCT is never connected to anything
            if (fromSegment.ConnectionType == RouteConnectionType.DCT
                || toSegment.ConnectionType == RouteConnectionType.DCT)
            {
                return false;
            }

            // OTS is never connected to anything
            if (fromSegment.ConnectionType == RouteConnectionType.OTS
                || toSegment.ConnectionType == RouteConnectionType.OTS)
            {
                return false;
            }

            if ((fromSegment.ConnectionType == toSegment.ConnectionType) && (fromSegment.Connection == toSegment.Connection))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Appends one "FROM CONN TO " group, or "CONN TO " when no from-identifier is given,
        /// always with a trailing space. SRS and OTS connections, as well as empty connection
        /// names, are written as DCT.
        /// </summary>
        private void AppendString(StringBuilder retval, string fromIdentifier, RouteConnectionType connectionType, string connection, string toIdentifier)
        {
            // don't use the SIDs/STARs or OTS/NAT TRACKS in the ATC String
            // The identifier are specific to the FRA area so it's useless outside
            // Also the ATC System might reject due to an unknown point
            if (connectionType == RouteConnectionType.SRS || connectionType == RouteConnectionType.OTS)
            {
                connection = "DCT";
            }

            if (string.IsNullOrEmpty(connection))
            {
                connection = "DCT";
            }

            if (string.IsNullOrEmpty(fromIdentifier))
            {
                retval.AppendFormat("{0} {1} ", connection, toIdentifier);
                return;
            }

            retval.AppendFormat("{0} {1} {2} ", fromIdentifier, connection, toIdentifier);
        }

        /// <summary>
        /// Adds one segment to the route items, replacing an SRS segment with its expanded legs.
        /// Null arguments are ignored.
        /// </summary>
        private void AddSegmentToRoute(List<AutorouteSegment> routeItems, AutorouteSegment segment)
        {
            if (routeItems == null || segment == null)
            {
                return;
            }

            // for SIDs and STARs we need to check all parts of the route
            if (segment.ConnectionType == RouteConnectionType.SRS)
            {
                List<AutorouteSegment> tempSegments = GetRouteSegmentsFromSRSSegment(segment);
                // Expansion gives null for an unparsable SRS id; the SRS segment is then kept
                // whole and later printed as DCT by AppendString.
                if (tempSegments == null)
                {
                    routeItems.Add(segment);

                    return;
                }

                routeItems.AddRange(tempSegments);

                return;
            }

            routeItems.Add(segment);
        }

        /// <summary>
        /// Splits a SID or STAR segment into legs along the SRS route items. Consecutive points are
        /// joined as DCT, except where the SRS route text names an airway after a point; then the
        /// leg runs along that airway to the next point that appears in the text, and the distances
        /// in between are summed. It returns null for non-SRS segments and for non-numeric, non-RAD
        /// ids.
        /// </summary>
        private List<AutorouteSegment> GetRouteSegmentsFromSRSSegment(AutorouteSegment tempSegment)
        {
            if (tempSegment == null || tempSegment.ConnectionType != RouteConnectionType.SRS)
            {
                return null;
            }

            ESRSData srsData = null;
            // A connection starting with "RAD" is looked up as RAD data and converted to ESRSData;
            // any other connection must parse as an integer SRS id.
            if (tempSegment.Connection.StartsWith("RAD"))
            {
                srsData = GetRADSRSById(tempSegment.Connection);
            }
            else
            {
                if (!int.TryParse(tempSegment.Connection, out int srsId))
                {
                    return null;
                }

                srsData = NavDataHelper.GetSRSById(srsId);
            }

            var retval = new List<AutorouteSegment>();
            AutorouteSegment segment = null;
            var connectionType = RouteConnectionType.DCT;
            var connection = RouteConnectionType.DCT.ToString();
            var distance = SelnoTix.Utility.ASUnits.Length.ASLength.Create(new SelnoTix.Utility.ASUnits.Length.NauticalMile(), 0);

            // segment is the open leg: it starts at one route item and waits for an end point.
            // previousPoint is the last point visited, which lets distance accumulate across the
            // skipped points of an airway leg.
            IPoint previousPoint = null;
            foreach (ESRSRouteItem item in srsData.SRSRouteItems)
            {
                IPoint point = item.Point;
                if (segment != null)
                {
                    // Adds the distance from the previous point (or from the open leg's start on
                    // the first step) to the current point, in nautical miles.
                    distance = SelnoTix.Utility.ASUnits.Length.ASLength.Create(new SelnoTix.Utility.ASUnits.Length.NauticalMile(), distance.In(new SelnoTix.Utility.ASUnits.Length.NauticalMile()) + CalculateDistance(previousPoint ?? segment.FromPoint, point).In(new NauticalMile()));
                    previousPoint = point;

                    // Uses the token that follows the open leg's start identifier in the SRS route
                    // text; the Contains test is a substring match on that text. For example, with
                    // "ALPHA DCT BRAVO UL1 DELTA" and items ALPHA, BRAVO, CHARL, DELTA, and
                    // provided the helper reports UL1 and not DCT as an airway, the result is
                    // ALPHA-BRAVO DCT and BRAVO-DELTA UL1, with the BRAVO-CHARL and CHARL-DELTA
                    // distances summed.
                    if (srsData.SRSRoute.Contains(segment.FromPoint.Identifier))
                    {
                        string nextConnection = FindNextSrsRouteItem(segment.FromPoint.Identifier, srsData.SRSRoute);
                        if (nextConnection == RouteConnectionType.DCT.ToString())
                        {
                            connectionType = RouteConnectionType.DCT;
                            connection = nextConnection;
                        }

                        if (NavDataHelper.IsAirway(nextConnection))
                        {
                            connectionType = RouteConnectionType.Airway;
                            connection = nextConnection;
                            // A point that is not named in the route text, such as CHARL above, is
                            // passed over with the leg left open, so the airway leg continues to a
                            // point the text names.
                            if (!srsData.SRSRoute.Contains(point.Identifier))
                            {
                                continue;
                            }
                        }
                    }

                    // Closes the open leg at this point, then resets the distance, type and
                    // connection to 0 and DCT for the next leg.
                    segment.ToPoint = point;
                    segment.ConnectionType = connectionType;
                    segment.Connection = connection;
                    segment.Distance = distance;

                    retval.Add(segment);
                    distance = SelnoTix.Utility.ASUnits.Length.ASLength.Create(new SelnoTix.Utility.ASUnits.Length.NauticalMile(), 0);
                    connectionType = RouteConnectionType.DCT;
                    connection = RouteConnectionType.DCT.ToString();
                }

                // Every route item, including the one that just closed a leg, starts the next open
                // leg.
                segment = new AutorouteSegment
                {
                    FromPoint = point
                };
            }

            // When the last produced leg does not end at the SRS's LastPointId, a closing leg is
            // added from it to that point, loaded by its integer id. Distance, type and connection
            // still hold what built up since the last closed leg, which is 0 and DCT when the
            // final item closed one.
            if (retval.LastOrDefault() != null && retval.Last().ToPoint.Identifier != srsData.LastPointId)
            {
                IPoint lastPoint = NavDataHelper.GetNAVFromNAV2ByPointId(srsData.LastPointIdInt);
                if (lastPoint != null)
                {
                    distance = SelnoTix.Utility.ASUnits.Length.ASLength.Create(new SelnoTix.Utility.ASUnits.Length.NauticalMile(), distance.In(new SelnoTix.Utility.ASUnits.Length.NauticalMile()) + CalculateDistance(retval.Last().ToPoint, lastPoint).In(new SelnoTix.Utility.ASUnits.Length.NauticalMile()));
                    segment = new AutorouteSegment
                    {
                        FromPoint = retval.Last().ToPoint,
                        ToPoint = lastPoint,
                        ConnectionType = connectionType,
                        Connection = connection,
                        Distance = distance
                    };

                    retval.Add(segment);
                }
            }

            return retval;
        }

        /// <summary>
        /// Returns the whitespace-delimited token that follows the first occurrence of the
        /// identifier in the route text. For example, "BRAVO" in "ALPHA DCT BRAVO UL1 DELTA" leaves
        /// "UL1 DELTA" and gives "UL1".
        /// </summary>
        private string FindNextSrsRouteItem(string fromPointIdentifier, string srsRoute)
        {
            int index = srsRoute.IndexOf(fromPointIdentifier, StringComparison.Ordinal);
            if (index < 0)
            {
                return string.Empty;
            }

            // An identifier that is not found, a route no longer than the identifier, or an
            // identifier at the very end of the text all give an empty string, which matches
            // neither DCT nor, via IsAirway, an airway in the caller.
            if (srsRoute.Length <= fromPointIdentifier.Length)
            {
                return string.Empty;
            }

            if (srsRoute.Length <= index + fromPointIdentifier.Length)
            {
                return string.Empty;
            }

            // Trim drops the separating space, so the first remaining space ends the token; with
            // no space left, the rest of the text is the token.
            string restString = srsRoute.Substring(index + fromPointIdentifier.Length).Trim();
            int endIndex = restString.IndexOf(" ", StringComparison.Ordinal);
            if (endIndex > 0)
            {
                return restString.Substring(0, endIndex);
            }

            return restString;
        }

        /// <summary>
        /// Builds an ESRSData from RAD data so that the SRS expansion can treat both sources alike.
        /// Id is -1, the route text and both endpoints are copied, and the route items link back to
        /// the new object. Any exception is written to the console and rethrown unchanged.
        /// </summary>
        private ESRSData GetRADSRSById(string radSrsId)
        {
            try
            {
                ERADData data = NavDataHelper.GetRADSRSById(radSrsId);
                var eSrsData = new ESRSData
                {
                    Id = -1,
                    SRSRoute = data.SRSRoute,
                    FirstPointId = data.FromPoint,
                    FirstPointLat = data.FromLat,
                    FirstPointLon = data.FromLon,
                    LastPointId = data.ToPoint,
                    LastPointLat = data.ToLat,
                    LastPointLon = data.ToLon
                };
                eSrsData.SRSRouteItems = GetSRSRouteItems(data.SRSRouteItems, eSrsData);
                return eSrsData;
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
                throw;
            }
        }

        /// <summary>
        /// Copies each RAD route item into an ESRSRouteItem that points back to the given SRS data
        /// and takes its Id, which is -1 for RAD. A null or empty input gives an empty list.
        /// </summary>
        private List<ESRSRouteItem> GetSRSRouteItems(List<ERADSRSRouteItem> radSrsRouteItems, ESRSData srsData)
        {
            var retval = new List<ESRSRouteItem>();
            if (radSrsRouteItems == null || !radSrsRouteItems.Any())
            {
                return retval;
            }

            foreach (ERADSRSRouteItem radItem in radSrsRouteItems)
            {
                var eItem = new ESRSRouteItem
                {
                    Id = radItem.Id,
                    Point = radItem.Point,
                    Number = radItem.Number,
                    SRSData = srsData,
                    SRSId = srsData.Id
                };
                retval.Add(eItem);
            }

            return retval;
        }

        /// <summary>
        /// Copies every field used for the ATC string into a new segment, reusing the same point
        /// objects. Distance is not copied.
        /// </summary>
        private AutorouteSegment CreateClone(AutorouteSegment segment)
        {
            if (segment == null)
            {
                return null;
            }

            AutorouteSegment retval = new AutorouteSegment
            {
                Connection = segment.Connection,
                ConnectionType = segment.ConnectionType,
                Flightlevel = segment.Flightlevel,
                FromPoint = segment.FromPoint,
                IsArrivalRoute = segment.IsArrivalRoute,
                ToPoint = segment.ToPoint
            };

            return retval;
        }

        /// <summary>
        /// Maps each segment to the output model, always using the FlightLevel unit. A null or
        /// empty input gives an empty list.
        /// </summary>
        public List<RouteSegment> ConvertToRouteSegments(List<AutorouteSegment> autorouteSegments)
        {
            var retval = new List<RouteSegment>();
            if (autorouteSegments == null || !autorouteSegments.Any())
            {
                return retval;
            }

            foreach (AutorouteSegment segment in autorouteSegments)
            {
                var tempSegment = new RouteSegment
                {
                    FlightLevel = new RouteFlightLevel
                    {
                        Unit = FlightLevelUnit.FlightLevel,
                        Value = segment.Flightlevel
                    },
                    Connection = segment.Connection,
                    ConnectionType = segment.ConnectionType,
                    FromPoint = GetRoutePoint(segment.FromPoint),
                    ToPoint = GetRoutePoint(segment.ToPoint)
                };
                retval.Add(tempSegment);
            }

            return retval;
        }

        /// <summary>
        /// Copies the id, identifier and latitude/longitude into a new RoutePoint, and throws
        /// RouteGenerationException when the point or its position is null.
        /// </summary>
        private RoutePoint GetRoutePoint(IPoint point)
        {
            if (point == null)
            {
                throw new RouteGenerationException("Error getting RoutePoint from Point - point is null");
            }

            if (point.Position == null)
            {
                throw new RouteGenerationException("Error getting RoutePoint from Point - point.Position is null");
            }

            return new RoutePoint
            {
                PointId = point.PointId,
                Identifier = point.Identifier,
                Position = new Position
                {
                    Latitude = point.Position.Latitude,
                    Longitude = point.Position.Longitude
                }
            };
        }

        /// <summary>
        /// Edits the route's lists in place. It removes at most the first segment of RouteStart and
        /// of RouteSegments when that segment starts at the departure airport, and at most the last
        /// one when it ends at the destination; matching is by identifier against the airport Id.
        /// </summary>
        private void RemoveAdepDestSegmentsFromRoute(clsRoute route)
        {
            if (route.RouteStart != null)
            {
                if (route.RouteStart.Any() && route.Adep != null && route.RouteStart.First().FromPoint.Identifier == route.Adep.Id)
                {
                    route.RouteStart.RemoveAt(0);
                }
                // Any is checked again because the first removal can empty a one-segment list, and
                // Last would then throw.
                if (route.RouteStart.Any() && route.Dest != null && route.RouteStart.Last().ToPoint.Identifier == route.Dest.Id)
                {
                    route.RouteStart.RemoveAt(route.RouteStart.Count - 1);
                }
            }

            if (route.RouteSegments != null)
            {
                if (route.RouteSegments.Any() && route.Adep != null && route.RouteSegments.First().FromPoint.Identifier == route.Adep.Id)
                {
                    route.RouteSegments.RemoveAt(0);
                }
                if (route.RouteSegments.Any() && route.Dest != null && route.RouteSegments.Last().ToPoint.Identifier == route.Dest.Id)
                {
                    route.RouteSegments.RemoveAt(route.RouteSegments.Count - 1);
                }
            }
        }
    }
}
