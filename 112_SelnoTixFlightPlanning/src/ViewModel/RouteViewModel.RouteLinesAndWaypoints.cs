/*
 * Builds the map geometry for the route view: polylines for resolved ATC routes, draft routes, the
 * PDP sequence, the great-circle line between departure and destination and direct
 * airport-to-airport lines, plus the waypoint markers with their zoom ranges. Each line builder
 * places its explicit points and fills long legs with great-circle intermediate points. The number
 * of intermediate points is the leg distance divided by INTERPOLATION_DISTANCE, and they are added
 * only when that count exceeds INTERPOLATION_LOWER_LIMIT. CreateRouteLine resolves an unresolved
 * route on demand, stores the result on the route and hands its points to CreateResolvedRouteLine.
 * UpdateWaypoints reads the flight log, flight specification and draft routes from the flight data
 * controller and gives each marker a minimum zoom through an index-keyed dictionary.
 */
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using Telerik.Windows.Controls.Map;
using IAirport = SelnoTix.NavigationDatabase.Interfaces.IAirport;
using System.Diagnostics;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.NavLookup;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// For now this is the central view model that manages route related view part. 
    /// No additional view model for the RoutePlanningDataVisualization.xaml is created as 
    /// almost all operations on regarding shadows or keyboard is connected to the map view model.
    /// </summary>
    public partial class RouteViewModel : ASViewModelBase, IGuideEnabledViewModel, IDisposable, IPreviewEnabledViewModel
    {

        /// <summary>
        /// Returns the display polyline of a flight route. When the route has no resolved ATC route
        /// yet, one is resolved here with a navigation lookup, so the caller must pass a lookup
        /// valid for the flight.
        /// </summary>
        private List<ASMapPoint> CreateRouteLine(EFlightRoute route, IPPS8NavLookupService navLookupService)
        {
            // An empty list, not null, is the result for null input or for a route that cannot be
            // resolved.
            List<ASMapPoint> route_line = new List<ASMapPoint>();
            if (route == null || navLookupService == null)
                return route_line;
            // Both SID and STAR use the FirstAccessible strategy, because this resolution only
            // feeds the map display.
            var sidStarStrategy = new SidStarInfo()
            {
                SidStrategy = SidStarStrategyType.FirstAccessible,
                StarStrategy = SidStarStrategyType.FirstAccessible
            };

            // if there is no resolved route, create another one for display.
            if (route.ResolvedAtcRoute == null)
            {
                // A fresh resolver is built per call from the given lookup service. No resolver is
                // kept between calls.
                ATCRouteResolverManager _atcRouteResolverManager = new ATCRouteResolverManager(navLookupService);
                // Declared outside the try so that the catch block can name the route text in its
                // log message.
                string atcRouteWithoutSIDSTAR = string.Empty;
                try
                {
                    // Any exception in this block, including a missing departure or destination
                    // airport, is caught below, and ResolvedAtcRoute then stays null.
                    atcRouteWithoutSIDSTAR = route.ATCRouteWithoutSIDSTAR;
                    // The route text is resolved between the two airport identifiers at the
                    // route's flight level, with SID and STAR chosen by the strategy above.
                    IATCRouteResolverResult result = _atcRouteResolverManager.ResolveAtcRoute(route.DepartureAirport.Airport.Identifier,
                        route.DestinationAirport.Airport.Identifier, atcRouteWithoutSIDSTAR, route.FlightLevel, sidStarStrategy);

                    // if there is FIR info in the result, then use it
                    IEnumerable<EAirspace> fir = _atcRouteResolverManager.GetFirListFromResolvedRoute(FlightDataController.DepartureTime,
                        result);
                        // The resolved route and its FIR list are stored on the route itself.
                        // Later calls for the same route therefore skip resolution and reuse the
                        // stored result.
                        route.SetResolvedAtcRoute(result.ResolvedRoute, fir);
                }
                catch (Exception ex)
                {
                    // A failed resolution is logged at debug level only, and drawing continues
                    // without this route's line.
                    ASLogManager.Instance.GetLogger(typeof(RouteViewModel)).Debug(string.Format("ATC route {0} could not be resolved.", atcRouteWithoutSIDSTAR), ex);
                }
            }

            // The route is still unresolved here when the resolver threw, so the empty line is
            // returned.
            if (route.ResolvedAtcRoute == null)
                return route_line;

            // CreateResolvedRouteLine returns null when the resolved route has no points. In that
            // case this method returns null as well, not an empty list.
            route_line = CreateResolvedRouteLine(route.ResolvedAtcRoute);
            return route_line;
        }

        /// <summary>
        /// Creates route line for resolved routes
        /// </summary>
        /// <param name="resolvedRoute"></param>
        /// <returns></returns>
        private List<ASMapPoint> CreateResolvedRouteLine(ResolvedATCRoute resolvedRoute)
        {
            // Returns null rather than an empty list when there is nothing to draw, and callers
            // pass that null on as MapPoints.
            if (resolvedRoute == null || resolvedRoute.Route == null || !resolvedRoute.Route.Any())
                return null;

            // Delegates to the point-list overload, which does the interpolation.
            return CreateResolvedRouteLine(resolvedRoute.Route);
        }

        /// <summary>
        /// Create route line for resolved routes
        /// </summary>
        /// <param name="routePoints"></param>
        /// <returns></returns>
        private List<ASMapPoint> CreateResolvedRouteLine(IEnumerable<ResolvedATCRoutePoint> routePoints)
        {
            // A null or empty sequence yields null.
            if (routePoints == null || !routePoints.Any())
                return null;

            //"* Interpolate every 5 miles. Just expand the positions list.

            List<ASMapPoint> route_line = new List<ASMapPoint>();
            // previouspoint only marks whether an earlier point has been kept. The distance checks
            // use previousposition.
            ResolvedATCRoutePoint previouspoint = null;

            // Holds the position of the last kept point. The 0/0 check and the interpolation
            // measure from it.
            ISphericalCoordinate previousposition = null;
            // Null entries are skipped entirely and do not reset the previous position, so the
            // next valid point joins straight to the last kept one.
            foreach (var routePoint in routePoints)
            {
                if (routePoint != null)
                {
                    // Each resolved point becomes a 2D spherical coordinate built from its
                    // latitude and longitude.
                    var position = GetPosition(routePoint.Lat, routePoint.Lon);
                    //Skip points at 0/0 that lie far away from the previous point. ResolveAtcRoute may add such a point
                    //for a route segment that is entered (not resolved)
                    if (previouspoint != null)
                    {
                        // The 0/0 test applies only after a first point has been kept, so a
                        // leading 0/0 point is always drawn. A skipped point leaves
                        // previousposition unchanged.
                        if(Math.Abs(routePoint.Lon) < double.Epsilon && Math.Abs(routePoint.Lat) < double.Epsilon)
                             if (position.CalcDistanceTo(previousposition, false) > 500)
                                 continue;

                        // The step count is truncated. For example, a leg of 4.9 interpolation
                        // distances gives 4 steps, and a leg shorter than one interpolation
                        // distance gives 0.
                        int interpolationSteps = (int)(position.As2DCoordinate.CalcDistanceTo(previousposition.As2DCoordinate, false) / INTERPOLATION_DISTANCE);
                        // Legs at or below the lower limit are drawn as a straight segment between
                        // the two explicit points.
                        if (interpolationSteps > INTERPOLATION_LOWER_LIMIT)
                        {
                            // The ASPoint wrappers are needed because ASSegment computes the
                            // great-circle intermediates between them.
                            ASPoint p1 = new ASPoint(previousposition);
                            ASPoint p2 = new ASPoint(position);

                            // Intermediate points are added before the current point, so the list
                            // stays ordered along the route.
                            List<ISphericalCoordinate> extra_points = new ASSegment(p1, p2).CalculateGCIntermediatePoints(interpolationSteps).ToList();
                            foreach (ISphericalCoordinate coord in extra_points)
                            {
                                // Intermediate points get their ICAO-formatted coordinate as
                                // description, the same as real route points.
                                route_line.Add(new ASMapPoint() { RealLocation = coord, Description = coord.ToIcaoString() });
                            }
                        }
                    }
                    // The current point is recorded only after the interpolation, so the next
                    // iteration measures its leg from this point.
                    previouspoint = routePoint;
                    route_line.Add(new ASMapPoint() { RealLocation = position, Description = position.ToIcaoString() });
                    previousposition = position;
                }
            }
            return route_line;
        }


        /// <summary>
        /// Builds one dashed polyline per draft route held by the flight data controller. Draft
        /// routes with no resolved route are left out.
        /// </summary>
        public List<ASMapLine> CreateResolvedRouteLines()
        {
            List<ASMapLine> resolvedRoutesLines = new List<ASMapLine>();
            if (FlightDataController.DraftRoutes == null ||
                FlightDataController.DraftRoutes == null || !FlightDataController.DraftRoutes.Any())
            {
                // With no draft routes the result is an empty list.
                return resolvedRoutesLines;
            }

            foreach (DraftRoute draftRoute in FlightDataController.DraftRoutes)
            {
                if (draftRoute == null || draftRoute.ResolvedRoute == null)
                {
                    continue;
                }

                // The point list is copied, so removing an entry below does not change the draft
                // route's resolved route.
                List<ResolvedATCRoutePoint> waypoints = draftRoute.ResolvedRoute.Route.ToList();
                // For an RCF destination route the first resolved point is dropped before drawing.
                if (draftRoute.SpecificRoutetype == SpecificRouteType.RCFDestination && waypoints.Any())
                {
                    // If the copy becomes empty, CreateResolvedRouteLine returns null and the line
                    // is created with null MapPoints.
                    waypoints.RemoveAt(0);
                }

                List<ASMapPoint> resolvedRouteLine = CreateResolvedRouteLine(waypoints);
                // Only the Destination type keeps the destination color. Every other specific
                // route type, RCFDestination included, is drawn in the alternate color.
                string color = DESTIONATION_COLOR;
                if (draftRoute.SpecificRoutetype != SpecificRouteType.Destination)
                    color = ALTERNATE_COLOR;
                // Draft route lines are dashed with "5" and appear only from
                // DESTINATION_ROUTE_MIN_ZOOM up to MAX_ZOOM.
                var resolvedRoutesLine = new ASMapLine()
                {
                    MapPoints = resolvedRouteLine,
                    Color = color,
                    ZoomRange = new ZoomRange(DESTINATION_ROUTE_MIN_ZOOM, MAX_ZOOM),
                    StrokeDashArray = "5",
                    Opacity = 0.9
                };
                resolvedRoutesLines.Add(resolvedRoutesLine);
            }

            return resolvedRoutesLines;
        }

        /// <summary>
        /// Wraps the resolved route with its route type, appends it to the controller's draft
        /// routes and refreshes the preview, so CreateResolvedRouteLines and UpdateWaypoints can
        /// pick it up. Draft routes accumulate: earlier ones are not removed here.
        /// </summary>
        public void DrawDraftRoute(ResolvedATCRoute resolvedRoute, SpecificRouteType specificRoutetype)
        {
            DraftRoute draftRoute = new DraftRoute(resolvedRoute, specificRoutetype);
            // DraftRoutes is used without a null check, so this call needs the controller's
            // collection to exist.
            FlightDataController.DraftRoutes.Add(draftRoute);
            RefreshPreview();
        }

        public void ClearDraftRoute()
        {
            // Removes every draft route through the controller. Unlike DrawDraftRoute, no preview
            // refresh is triggered here.
            FlightDataController.ClearDraftRoutes();
        }

        /// <summary>
        /// Turns a latitude/longitude pair into the 2D spherical coordinate type that the map
        /// points use.
        /// </summary>
        private ISphericalCoordinate GetPosition(double lat, double lon)
        {
            return new ASSphereCoord2D(lat, lon);
        }

        /// <summary>
        /// Gets the navigation lookup service for the given date and user from the shared
        /// NavLookupService.Instance factory.
        /// </summary>
        private IPPS8NavLookupService GetNavLookup(DateTime dateTime
            , global::ASInterfaces.UserInterfaces.IUser user)
        {
            return NavLookup.NavLookupService.Instance(dateTime, user);
        }

        /// <summary>
        /// Builds the semi-transparent line through the PDP sequence's navigation events. It
        /// returns null when the selected route is not to be drawn or when the flight log, the PDP
        /// sequence or its events are missing.
        /// </summary>
        private ASMapLine CreatePDPLine()
        {
            if (!m_FlightDataController.ShouldDrawSelectedRoute)
                return null;

            if (m_FlightDataController == null ||
                m_FlightDataController.FlightLog == null ||
                m_FlightDataController.FlightLog.PDPSequence == null ||
                m_FlightDataController.FlightLog.PDPSequence.NavEvents == null)
                return null;

            // The events are copied into a list before being handed to CreateLine.
            List<IEFlightNavEvent> points =
                m_FlightDataController.FlightLog.PDPSequence.NavEvents.ToList();

            List<ASMapPoint> route_line = CreateLine(points);
            // The PDP line uses the alternate color at opacity 0.6 and has no dash pattern, so it
            // is drawn solid.
            ASMapLine result = new ASMapLine()
            {
                MapPoints = route_line,
                Color = ALTERNATE_COLOR,
                ZoomRange = new ZoomRange(DESTINATION_ROUTE_MIN_ZOOM, MAX_ZOOM),
                Opacity = 0.6
            };
            return result;
        }

        /// <summary>
        /// Builds the dotted great-circle line from the start of the flight to the destination
        /// airport. It returns null when either airport is missing.
        /// </summary>
        private ASMapLine getMainGCDLine()
        {
            ASMapLine result = null;
            if (m_FlightDataController.DepartureAirport != null && m_FlightDataController.DestinationAirport != null)
            {
                var maingcdroute = new List<ASMapPoint>();

                ISphericalCoordinate departureLocation = null;

                // For a reclearance flight with a selected decision point, the line starts at that
                // decision point instead of the departure airport.
                if (m_FlightDataController.FlightSpec.IsReclearenceFlight && m_FlightDataController.FlightSpec.ReclearanceInFlightSelectedDecisionPoint != null)
                {
                    // The decision point's coordinate is used only if it is spherical. Otherwise
                    // the method returns null and no line is drawn.
                    departureLocation = m_FlightDataController.FlightSpec.ReclearanceInFlightSelectedDecisionPoint.Position.Coordinate as
                        ISphericalCoordinate;
                    if (departureLocation == null)
                        return result;
                }
                else
                    departureLocation = m_FlightDataController.DepartureAirport.Position;

                // The start and end points are added explicitly, and the intermediates fill the
                // space between them, so the line keeps its exact endpoints.
                maingcdroute.Add(new ASMapPoint()
                {
                    RealLocation = departureLocation,
                    Description = departureLocation.ToIcaoString()
                });

                var destinationLocation = m_FlightDataController.DestinationAirport.Position;

                // The step count uses the 2D form of both coordinates, the same as the
                // resolved-route legs.
                int interpolationSteps = (int)(departureLocation.As2DCoordinate.CalcDistanceTo(destinationLocation.As2DCoordinate, false) / INTERPOLATION_DISTANCE);
                if (interpolationSteps > INTERPOLATION_LOWER_LIMIT)
                {
                    ASPoint origin = new ASPoint(departureLocation);
                    ASPoint destination = new ASPoint(destinationLocation);
                    List<ISphericalCoordinate> intermediates = new ASSegment(origin, destination).CalculateGCIntermediatePoints(interpolationSteps).ToList();
                    foreach (ISphericalCoordinate coord in intermediates)
                    {
                        maingcdroute.Add(new ASMapPoint() { RealLocation = coord, Description = coord.ToIcaoString() });
                    }
                }

                maingcdroute.Add(new ASMapPoint()
                {
                    RealLocation = destinationLocation,
                    Description = destinationLocation.ToIcaoString()
                });

                // The line is named "MainGCDLine", dotted with "2" at thickness 1 and drawn in the
                // destination color.
                result = new ASMapLine()
                {
                    Name = "MainGCDLine",
                    MapPoints = maingcdroute,
                    Color = DESTIONATION_COLOR,
                    LineThickness = 1,
                    StrokeDashArray = "2",

                    Opacity = 0.6,
                    ZoomRange = new ZoomRange()
                    {
                        Min = DESTINATION_ROUTE_MIN_ZOOM,
                        Max = MAX_ZOOM
                    }
                };
            }

            return result;
        }

        /// <summary>
        /// Convenience overload that draws a direct line between the two airports' positions. Both
        /// airports must be non-null.
        /// </summary>
        private ASMapLine CreateDirectLine(IAirport from, IAirport to, int minZoom, string color, string strokeDashArray = null, double lineThickness = 0)
        {
            return CreateDirectLine(from.Position, to.Position, minZoom, color, strokeDashArray, lineThickness);
        }
        /// <summary>
        /// Builds a great-circle line between two coordinates. strokeDashArray defaults to null and
        /// lineThickness to 0, and both are passed to the line unchanged.
        /// </summary>
        private ASMapLine CreateDirectLine(ISphericalCoordinate from, ISphericalCoordinate to, int minZoom, string color, string strokeDashArray = null, double lineThickness = 0)
        {
            var result = new List<ASMapPoint>() { new ASMapPoint() { RealLocation = from, Description = from.ToIcaoString() } };

            // Unlike the other builders, the distance here is measured directly on the spherical
            // coordinates, without converting them to 2D first.
            int interpolationSteps = (int)(from.CalcDistanceTo(to, false) / INTERPOLATION_DISTANCE);
            if (interpolationSteps > INTERPOLATION_LOWER_LIMIT)
            {
                ASPoint p1 = new ASPoint(from);
                ASPoint p2 = new ASPoint(to);

                List<ISphericalCoordinate> intermediates = new ASSegment(p1, p2).CalculateGCIntermediatePoints(interpolationSteps).ToList();

                foreach (var item in intermediates)
                {
                    result.Add(new ASMapPoint() { RealLocation = item, Description = item.ToIcaoString() });
                }
            }
            // The end point is added last, after any intermediates.
            result.Add(new ASMapPoint() { RealLocation = to, Description = to.ToIcaoString() });
            return new ASMapLine()
            {
                MapPoints = result,
                Color = color,
                Opacity = 0.6,
                StrokeDashArray = strokeDashArray,
                LineThickness = lineThickness,
                ZoomRange = new ZoomRange() { Min = minZoom, Max = MAX_ZOOM }
            };
        }

        #region HoldingFix
        /// <summary>
        /// Rebuilds the waypoint markers in a fixed order: flight log waypoints, reclearance
        /// original route points, ETP waypoints, the PDP point, then points of the map
        /// visualisation routes. The zoom pass then sets each marker's zoom range, and temporary
        /// items and draft-route points are appended after it.
        /// </summary>
        public void UpdateWaypoints()
        {
            List<ASMapPoint> waypoints = new List<ASMapPoint>();
            // Maps a marker's index in the waypoint list to its minimum zoom. Indices without an
            // entry get minimum zoom 0 in the zoom pass.
            Dictionary<int, int> zoom = new Dictionary<int, int>();
            // Marks the indices of RCF decision points. The zoom pass gives these points
            // RCF_ERA_MIN_ZOOM regardless of the zoom dictionary.
            Dictionary<int, bool> bIsDecisionPoint = new Dictionary<int, bool>();

            EFlightLog log = m_FlightDataController.FlightLog;
            EFlightSpecification fs = m_FlightDataController.FlightSpec;

            // The bound Waypoints collection is reset to an empty collection at the start of each
            // update.
            Waypoints = new ObservableCollection<ASMapPoint>();
            if (log != null && fs != null && fs.FlightRoute != null && FlightDataController.ShouldDrawSelectedRoute)
            {
                int i = 0;
                string prevAirway = "";
                ISphericalCoordinate prevPosition = null;
                // Only navigation events that have both a position and a waypoint become markers.
                // The running index i counts these filtered events only.
                foreach (var navEvent in log.NavEvents.Where(n => n.NAVPosition != null && n.NAVPosition.WayPoint != null))
                {
                    // The label is the waypoint id, and the tooltip shows the accumulated distance
                    // formatted as nautical miles.
                    ASImageMapPoint wp = new ASImageMapPoint()
                    {
                        RealLocation = navEvent.NAVPosition.Position,
                        PointLabel = navEvent.NAVPosition.WayPoint.Id,
                        ToolTip = navEvent.AccumulatedDistance.ToString<NauticalMile>(0)
                    };

                    var image = BitmapLoader.Instance.Load(WAYPOINT_IMAGE_NAME, ImageCategory.MapIcon);

                    // The waypoint whose id equals the RCF waypoint of a reduced contingency fuel
                    // flight gets the decision point image and is recorded as a decision point.
                    if (fs.IsReducedContingencyFuel && navEvent.NAVPosition.WayPoint.Id == fs.RCFWaypoint)
                    {
                        bIsDecisionPoint.Add(i, true);
                        image = BitmapLoader.Instance.Load(RCF_DECISION_POINT_IMAGE_NAME, ImageCategory.MapIcon);
                    }
                    wp.PointImage = image;

                    zoom.Add(i, WAYPOINT_MIN_ZOOM);

                    // When a waypoint lies on the same airway as the previous one and closer than
                    // 50 distance units, the previous marker's minimum zoom is set to
                    // SAME_AIRWAY_WAYPOINT_MIN_ZOOM. This makes the spacing of close points on one
                    // airway depend on zoom.
                    if (navEvent.NAVPosition.Airway.AirWayId == prevAirway &&
                        prevPosition != null &&
                        prevPosition.CalcDistanceTo(navEvent.Position, false) < 50 &&
                        i > 0)
                    {
                        if (zoom.ContainsKey(i - 1))
                        {
                            zoom[i - 1] = SAME_AIRWAY_WAYPOINT_MIN_ZOOM;
                        }
                        else
                        {
                            zoom.Add(i - 1, SAME_AIRWAY_WAYPOINT_MIN_ZOOM);
                        }
                    }
                    // Position and airway are remembered for the next event's comparison.
                    prevPosition = navEvent.Position;
                    prevAirway = navEvent.NAVPosition.Airway.AirWayId;
                    waypoints.Add(wp);
                    i++;
                }
            }

            if (waypoints.Count > 0)
            {
                // The final flight log waypoint is drawn without a label.
                waypoints.Last().PointLabel = "";
            }


            // WaypointsCache is assigned the flight log waypoints before the reclearance, ETP, PDP
            // and visualisation points are appended to the same list.
            WaypointsCache = waypoints;


            //Display waypoints of the selected flight for reclerance in flight
            if (log != null &&
                fs != null &&
                fs.IsReclearenceFlight &&
                fs.ReclearanceInFlightOriginalFlightRoutePoints != null &&
                fs.ReclearanceInFlightOriginalFlightRoutePoints.Count > 0)
            {
                // Keys continue after the highest used key. For example, 12 log waypoints use keys
                // 0 to 11, so the first reclearance point gets key 12, which is also its index in
                // the waypoint list.
                int k = 0;
                if (zoom != null && zoom.Keys.Any())
                    k = zoom.Keys.Max() + 1;
                foreach (IERoutePoint RoutePoint in fs.ReclearanceInFlightOriginalFlightRoutePoints)
                {
                    // Original route points of a reclearance flight are shown with a position
                    // only, without label, tooltip or image.
                    ASImageMapPoint wp = new ASImageMapPoint()
                    {
                        RealLocation = GetPosition(RoutePoint.Position.Coordinate.Latitude, RoutePoint.Position.Coordinate.Longitude),
                    };
                    zoom.Add(k, WAYPOINT_MIN_ZOOM);
                    waypoints.Add(wp);
                    k++;
                }
            }

            // ETP waypoints are shown only when ShowOnMapETPPoints is set and the flight is an
            // ExOPS flight with at least one ETP waypoint. They use the decision point image and
            // ETOPS_AIRPORT_MIN_ZOOM.
            if (ShowOnMapETPPoints && log != null && fs != null && fs.IsExOPSFlight && log.ETPWaypoints != null && log.ETPWaypoints.Count > 0)
            {
                int k = 0;
                if (zoom != null && zoom.Keys.Any())
                    k = zoom.Keys.Max() + 1;

                foreach (IMainlogWaypoint mainLogWp in log.ETPWaypoints)
                {
                    ASImageMapPoint wp = new ASImageMapPoint()
                    {
                        RealLocation = GetPosition(mainLogWp.Position.Coordinate.Latitude, mainLogWp.Position.Coordinate.Longitude),
                        ToolTip = mainLogWp.WaypointId + Environment.NewLine + mainLogWp.WaypointInfo,
                        PointLabel = mainLogWp.WaypointId,
                        Description = mainLogWp.WaypointId,
                        PointImage = BitmapLoader.Instance.Load(RCF_DECISION_POINT_IMAGE_NAME, ImageCategory.MapIcon)
                    };

                    zoom.Add(k, ETOPS_AIRPORT_MIN_ZOOM);
                    waypoints.Add(wp);
                    k++;
                }
            }

            if (log != null && fs != null && fs.IsPDPPlanningFlight && fs.PDPPoint != null)
            {
                int k = 0;
                if (zoom != null && zoom.Keys.Any())
                    k = zoom.Keys.Max() + 1;

                // The PDP marker comes from CreatePDPPointMapItem and is given PDPPOINT_MIN_ZOOM
                // at the next free key.
                ASMapPoint pdp = CreatePDPPointMapItem();

                zoom.Add(k, PDPPOINT_MIN_ZOOM);
                waypoints.Add(pdp);
            }

            //Display waypoints of DraftRoutes
            if (FlightDataController != null && FlightDataController.MapVisualisationRoutes != null && FlightDataController.MapVisualisationRoutes.Any())
            {
                // prevLocation carries over between visualisation routes, while prevAirway is
                // reset for each route below.
                ISphericalCoordinate prevLocation = null;
                int k = 0;
                if (zoom != null && zoom.Keys.Any())
                    k = zoom.Keys.Max() + 1;

                foreach (EFlightRoute route in FlightDataController.MapVisualisationRoutes.Values)
                {
                    if (route == null || route.ResolvedAtcRoute == null || route.ResolvedAtcRoute.Route == null || !route.ResolvedAtcRoute.Route.Any())
                        continue;

                    string prevAirway = string.Empty;

                    foreach (ResolvedATCRoutePoint routeItem in route.ResolvedAtcRoute.Route)
                    {
                        var positionItem = GetPosition(routeItem.Lat, routeItem.Lon);
                        // A route point that has the same label as an existing marker and an equal
                        // location, as judged by AreEqual, is skipped. A fix shared with the
                        // flight log, or with an earlier route, is therefore drawn once.
                        if (waypoints.Any(w => w.PointLabel == routeItem.Identifier && AreEqual(w.RealLocation, positionItem)))
                            continue;

                        ASImageMapPoint wp = new ASImageMapPoint()
                        {
                            RealLocation = positionItem,
                            PointLabel = routeItem.Identifier,
                            ToolTip = routeItem.Identifier,
                            PointImage = BitmapLoader.Instance.Load(WAYPOINT_IMAGE_NAME, ImageCategory.MapIcon),
                        };

                        // A key is added only for points that were not skipped, so k stays in step
                        // with the marker's index in the waypoint list.
                        zoom.Add(k, WAYPOINT_MIN_ZOOM);
                        var location = GetPosition(routeItem.Lat, routeItem.Lon);
                        // This is the same same-airway rule as for the flight log, here based on
                        // the point's connection from the previous point.
                        if (routeItem.ConnectionFromPrevious == prevAirway
                            && prevLocation != null
                            && CalculateDistance(location, prevLocation) < 50
                            && k > 0)
                        {
                            if (zoom.ContainsKey(k - 1))
                                zoom[k - 1] = SAME_AIRWAY_WAYPOINT_MIN_ZOOM;
                            else
                                zoom.Add(k - 1, SAME_AIRWAY_WAYPOINT_MIN_ZOOM);
                        }

                        prevLocation = location;

                        prevAirway = routeItem.ConnectionFromPrevious;
                        waypoints.Add(wp);
                        k++;
                    }
                }
            }

            //zoom level handling
            int j = 0;
            // The index j walks the waypoint list in order, so the key of each zoom entry must
            // match the marker's position in the list.
            foreach (var wp in waypoints)
            {
                int min = 0;
                int max = MAX_ZOOM;

                //if zoom dictionary has an entry for this item use it
                if (zoom.ContainsKey(j))
                    min = zoom[j];

                //bIsDecisionPoint change the min zoom to RCF_ERA_MIN_ZOOM before getting ERA
                if (bIsDecisionPoint.ContainsKey(j) && bIsDecisionPoint[j])
                    min = RCF_ERA_MIN_ZOOM;

                // Every marker gets MAX_ZOOM as its upper bound.
                wp.PointZoomRange = new ZoomRange()
                {
                    Min = min,
                    Max = max
                };
                j++;
            }



            // Temporary map items are added after the zoom pass, so that pass does not set their
            // range. They are created with MAIN_AIRPORT_MIN_ZOOM and the RCF ERA image, and items
            // that are not ERoutePoint are ignored.
            if (m_FlightDataController.TemporaryMapItems != null)
            {
                foreach (var item in m_FlightDataController.TemporaryMapItems.Items)
                {
                    ERoutePoint wp = item as ERoutePoint;
                    if (wp != null)
                    {
                        ASMapPoint mapItem = CreateRoutePointMapItem(wp, MAIN_AIRPORT_MIN_ZOOM, RCF_ERA_IMAGE_NAME);
                        waypoints.Add(mapItem);
                    }
                }
            }

            //Creating the waypoint from the route collection
            if (m_FlightDataController.DraftRoutes != null)
            {
                foreach (DraftRoute draftRoute in m_FlightDataController.DraftRoutes)
                {
                    // Draft routes with two or fewer points are skipped, because they have no
                    // points between their first and last point.
                    if (draftRoute == null || draftRoute.ResolvedRoute == null || draftRoute.ResolvedRoute.Route == null || draftRoute.ResolvedRoute.Route.Count() <= 2)
                    {
                        continue;
                    }

                    List<ResolvedATCRoutePoint> routePoints = draftRoute.ResolvedRoute.Route.ToList();
                    // The first and last points are dropped, so only intermediate fixes become
                    // markers. For example, a 5-point route yields 3 markers.
                    routePoints.RemoveAt(0);
                    routePoints.RemoveAt(routePoints.Count - 1);

                    foreach (ResolvedATCRoutePoint item in routePoints)
                    {
                        if (item != null)
                        {
                            // Each intermediate resolved point is wrapped in an ERoutePoint so it
                            // can share the route point marker builder, with its identifier and
                            // name carried over.
                            ERoutePoint wp = new ERoutePoint()
                            {
                                Position = new ASPoint(new ASSphereCoord2D(item.Lat, item.Lon)),
                                PointId = item.Identifier,
                                Name = item.Name
                            };
                            ASMapPoint mapItem = CreateRoutePointMapItem(wp, MAIN_AIRPORT_MIN_ZOOM, WAYPOINT_IMAGE_NAME);
                            waypoints.Add(mapItem);
                        }
                    }
                }
            }


        }
        #endregion

    }
}
