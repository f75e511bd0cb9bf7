using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASFlight.Entity.GridMora;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits;
using Microsoft.SqlServer.Types;

namespace SelnoTix.Domain.ASFlight.Mediator.GridMora {
    /// <summary>
    /// Calculate GridMora for a specific flight route (Depart, Filed or Target)
    /// </summary>
    public abstract class MSpecificRouteTypeGridMoraCalculator {
        private IPPS8NavLookupService m_NavLookupService;
        private readonly object m_NavLookupServiceLockObject = new object();

        /// <summary>
        /// Gets the specific route type supported by the implementation
        /// </summary>
        /// <returns></returns>
        protected abstract SpecificRouteType GetRouteType();

        /// <summary>
        /// Gets a string representing the route type (the string is used in error messages if calculation cannot be performed)
        /// </summary>
        protected abstract string GetRouteTypeString();

        /// <summary>
        /// Calculates the climb distance
        /// </summary>
        protected abstract ASLength CalculateClimbDistance();

        /// <summary>
        /// Calculates the descent distance
        /// </summary>
        protected abstract ASLength CalculateDescentDistance();

        public MSpecificRouteTypeGridMoraCalculator(EFlightLog flightLog, EFlightSpecification flightSpec, IMGridMoraDataProvider gridMoraDataProvider) {
            FlightLog = flightLog;
            FlightSpec = flightSpec;
            if (FlightSpec != null) {
                AircraftDataUtililies = new AircraftDataUtilities(FlightSpec.Aircraft);
            }
            User = flightSpec?.User;
            GridMoraDataProvider = gridMoraDataProvider;
        }

        public AircraftDataUtilities AircraftDataUtililies { get; }

        public global::ASInterfaces.UserInterfaces.IUser User { get; }
        protected EFlightLog FlightLog { get; }
        protected EFlightSpecification FlightSpec { get; }
        protected EFlightRoute Route { get; set; }
        protected ASLength RouteDistance { get; set; }
        protected DateTime DepartureTime { get; set; }
        protected IMGridMoraDataProvider GridMoraDataProvider { get; }
        protected double ClimbRateFeetPerMinute { get; set; }
        protected double ClimbRateFeetPerNM { get; set; }
        protected double DescentRateFeetPerMinute { get; set; }
        protected double DescentRateFeetPerNM { get; set; }

        /// <summary>
        /// Gets a Grid Mora calculation result
        /// </summary>
        public GridMoraCalculationResult GetGridMoraResult() {
            // The steps below run in a fixed order. GetSpatialPath fills _gridMoraRoutePath, and
            // CalculateRouteDistance reads it. RouteDistance must be set before any Is...Segment
            // or Get...StartDistance call, because those measure from the route end.
            try {
                var gridMoraResult = new GridMoraCalculationResult(GetRouteType());
                // Get spatial route path
                var spatialRoutePath = GetSpatialPath(Route);
                // A missing path gives IsViolatingGridMora false together with ErrorText. Callers
                // must read ErrorText to tell "not checked" apart from "no violation".
                if (spatialRoutePath == null) {
                    gridMoraResult.IsViolatingGridMora = false;
                    gridMoraResult.ErrorText = "Spatial route path for " + GetRouteTypeString() + " is missing";
                    return gridMoraResult;
                }

                // Calculate total route distance
                RouteDistance = CalculateRouteDistance();

                // Calculate climb rate
                CalculateClimbRate(Route.FlightLevel);

                // Calculate descent rate
                CalculateDescentRate(Route.FlightLevel);

                // Calculate climb distance
                var climbDistance = CalculateClimbDistance();

                // Calculate departure procedure distance
                var departureProcedureDistance = CalculateDepartureProcedureDistance(Route);

                // Calculate descent distance
                var descentDistance = CalculateDescentDistance();

                // Calculate arrival procedure distance
                var arrivalProcedureDistance = CalculateArrivalProcedureDistance(Route);

                // Get Grid Mora elements in spatial route path
                var gridMoraList = GridMoraDataProvider.GetGridMoraElementsForRoutePath(spatialRoutePath);

                // GetSpatialPath may have resolved the ATC route itself, so this check only
                // catches a route that still has no resolution.
                if (Route.ResolvedAtcRoute == null) {
                    gridMoraResult.IsViolatingGridMora = false;
                    gridMoraResult.ErrorText = "Spatial route path for " + GetRouteTypeString() + " is missing - route not resolved";
                    return gridMoraResult;
                }

                var invalidGridMoraPointList = new List<InvalidGridMoraPoint>();

                ResolvedATCRoutePoint fromRoutePoint = null;
                // The loop walks consecutive point pairs. The first point only seeds
                // fromRoutePoint, and every branch must advance fromRoutePoint before the next
                // pair.
                foreach (var toPoint in _gridMoraRoutePath.CompleteRoutePath) {
                    if (fromRoutePoint != null) {
                        var routeSegment = CreateGridMoraRouteSegment(fromRoutePoint, toPoint);

                        // Check whether there Grid Mora elements in route segment
                        var isGridMoraInSegment = gridMoraList.Where(g => AreShapesIntersecting(g, routeSegment.Line)).ToList().Any();
                        // Segments that touch no Grid Mora shape are skipped before any phase
                        // split, so the more costly splitting below only runs where terrain data
                        // exists.
                        if (!isGridMoraInSegment) {
                            fromRoutePoint = toPoint;
                            continue;
                        }

                        // Check which part of the route (procedure or cruise) the segment belongs to
                        GridMoraViolation gridMoraViolation = null;
                        // The branches are tested in route order, and the first match wins. A
                        // segment that fits none of them keeps a null violation and is not
                        // reported.
                        if (IsDepartureProcedureSegment(routeSegment, departureProcedureDistance)) {
                            // Route segment is part departure procedure - no violation
                            gridMoraViolation = null;
                        } else if (IsDepartureProcedureAndCruiseSegment(routeSegment, departureProcedureDistance)) {
                            gridMoraViolation = GetGridMoraViolationFromDepartureProcedureAndCruiseSegment(routeSegment, departureProcedureDistance, climbDistance, gridMoraList);
                        } else if (IsCruiseSegment(routeSegment, departureProcedureDistance, arrivalProcedureDistance)) {
                            gridMoraViolation = GetGridMoraViolationFromCruiseSegment(routeSegment, gridMoraList);
                        } else if (IsCruiseAndArrivalProcedureSegment(routeSegment, arrivalProcedureDistance)) {
                            gridMoraViolation = GetGridMoraViolationFromCruiseAndArrivalProcedureSegment(routeSegment, departureProcedureDistance, climbDistance, arrivalProcedureDistance, descentDistance, gridMoraList);
                        } else if (IsArrivalProcedureSegment(routeSegment, arrivalProcedureDistance)) {
                            // Route segment is part arrival procedure - no violation
                            gridMoraViolation = null;
                        }

                        // Calculate any violation...
                        if (gridMoraViolation != null && gridMoraViolation.ViolatingGridMora != null) {
                            // Get flight phase and current flight level...
                            var flightPhase = GetFlightPhase(routeSegment, climbDistance, descentDistance);
                            // The level is taken at the segment's end point, using the phase found
                            // for the whole segment.
                            var currentFlightlevel = GetFlightlevelForRoutePoint(toPoint, flightPhase, climbDistance, descentDistance);
                            // A level of 0 comes from the departure point or from an FL string
                            // that cannot be parsed. Such entries are dropped, because a 0 level
                            // could not be shown meaningfully in the warning.
                            if (currentFlightlevel > 0) {
                                invalidGridMoraPointList.Add(new InvalidGridMoraPoint {
                                    FromPoint = fromRoutePoint,
                                    ToPoint = toPoint,
                                    FlightLevel = currentFlightlevel,
                                    GridMora = gridMoraViolation
                                });
                            }
                        }
                    }
                    fromRoutePoint = toPoint;
                }

                // Only a non-empty list sets the violation flag. With no violations the result
                // keeps its defaults and has no warning text.
                if (invalidGridMoraPointList.Any()) {
                    gridMoraResult.IsViolatingGridMora = true;
                    gridMoraResult.GridMoraWarning = GetGridMoraWarningTextForFlight(invalidGridMoraPointList);
                }
                return gridMoraResult;
            } catch (Exception ex) {
                Console.WriteLine(ex);
                // A bare throw rethrows the same exception and keeps its original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Gets the flight phase for the route segment in the context of distances for climb and descent
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="climbDistance">Distance from departure point to top of climb</param>
        /// <param name="descentDistance">Distance from top of descent to target point</param>
        private FlightPhaseCode GetFlightPhase(GridMoraRouteSegment routeSegment, ASLength climbDistance, ASLength descentDistance) {
            // The checks run in order, so a later match overrides an earlier one. Descent is
            // tested last and wins over cruise. Example: route 300 NM, descent 100 NM gives
            // descent start 200 NM, so a segment starting at 210 NM is Descent.
            FlightPhaseCode flightPhase = FlightPhaseCode.ClimbPhase;
            // The phase moves to cruise only once the segment end lies strictly past top of climb.
            // A segment ending exactly at the climb distance stays Climb.
            if (routeSegment.ToPoint.AccumulatedDistance > climbDistance) {
                flightPhase = FlightPhaseCode.CruisePhase;
            }
            var descentDistanceStart = GetDescentStartDistance(descentDistance);
            // Descent is decided by the segment start, not its end, so a segment that crosses top
            // of descent counts as cruise.
            if (routeSegment.FromPoint.AccumulatedDistance > descentDistanceStart) {
                flightPhase = FlightPhaseCode.DescendPhase;
            }
            return flightPhase;
        }

        /// <summary>
        /// Gets the flight level for the route point
        /// </summary>
        /// <param name="routePoint">The route point to get flightevel for</param>
        /// <param name="flightPhase">Flight phase calculated from route segment</param>
        /// <param name="climbDistance">Distance from departure point to top of climb</param>
        /// <param name="descentDistance">Distance from top of descent to target point</param>
        /// <returns></returns>
        private int GetFlightlevelForRoutePoint(ResolvedATCRoutePoint routePoint, FlightPhaseCode flightPhase, ASLength climbDistance, ASLength descentDistance) {
            // A point at accumulated distance 0 is treated as the departure point and gets level
            // 0. The caller then skips it.
            if (Math.Abs(routePoint.Distance_accumulated) < double.Epsilon) {
                // Point is the departure point...
                return 0;
            }

            // A phase other than the three handled here leaves the level at 0.
            var flightLevel = 0;
            if (flightPhase == FlightPhaseCode.ClimbPhase) {
                // Calculate flightlevel during climb phase
                flightLevel = GetFlightlevelForClimbPoint(routePoint, climbDistance);
            }
            if (flightPhase == FlightPhaseCode.CruisePhase) {
                // Calculate flightlevel during cruise phase
                flightLevel = GetFlightlevelForCruisePoint(routePoint);
            }
            if (flightPhase == FlightPhaseCode.DescendPhase) {
                // Calculate flightlevel during descent phase
                flightLevel = GetFlightlevelForDescentPoint(routePoint, descentDistance);
            }

            return flightLevel;
        }

        /// <summary>
        /// Gets the current climb flight level
        /// </summary>
        /// <param name="routePoint"></param>
        /// <param name="climbDistance"></param>
        /// <returns></returns>
        private int GetFlightlevelForClimbPoint(ResolvedATCRoutePoint routePoint, ASLength climbDistance) {
            // This guards the division below against the departure point as well.
            if (Math.Abs(routePoint.Distance_accumulated) < double.Epsilon) {
                // Point is the departure point...
                return 0;
            }

            // Flight level for route point
            var routePointFlightlevel = GetFlightlevelAsInteger(routePoint.FL);

            // Inside the climb the level grows linearly from 0 with distance. Example: FL350,
            // climb distance 100 NM, point at 40 NM gives round(350 × 0.4) = 140.
            if (routePoint.Distance_accumulated < climbDistance.InNauticalMiles()) {
                // Calculate flightlevel as part of climb
                return (int)Math.Round(routePointFlightlevel * (routePoint.Distance_accumulated / climbDistance.InNauticalMiles()), 0);;
            }
            // Climb distance is before the route point - calculate flightlevel as part of cruise
            return routePointFlightlevel;
        }

        /// <summary>
        /// Gets the current cruise flight level
        /// </summary>
        /// <param name="routePoint"></param>
        /// <returns></returns>
        private int GetFlightlevelForCruisePoint(ResolvedATCRoutePoint routePoint) {
            // The cruise level is the point's own FL. Only the departure point is overridden to 0.
            if (Math.Abs(routePoint.Distance_accumulated) < double.Epsilon) {
                // Point is the departure point...
                return 0;
            }

            // Flight level for route point
            var routePointFlightlevel = GetFlightlevelAsInteger(routePoint.FL);

            // Calculate flightlevel as part of cruise
            return routePointFlightlevel;
        }

        /// <summary>
        /// Gets the current descent flight level
        /// </summary>
        /// <param name="routePoint"></param>
        /// <param name="descentDistance"></param>
        /// <returns></returns>
        private int GetFlightlevelForDescentPoint(ResolvedATCRoutePoint routePoint, ASLength descentDistance) {
            if (Math.Abs(routePoint.Distance_accumulated) < double.Epsilon) {
                // Point is the departure point...
                return 0;
            }

            // Flight level for route point
            var routePointFlightlevel = GetFlightlevelAsInteger(routePoint.FL);
            // This is kept as a raw nautical-mile double so it can be mixed with InNauticalMiles()
            // values below.
            var routePointDistance = routePoint.Distance_accumulated;

            // Calculate flightlevel
            var descentStartDistance = GetDescentStartDistance(descentDistance);
            // A negative start (descent longer than the route) or a zero descent distance keeps
            // the point's own level. The zero check also guards the division below.
            if (descentStartDistance < ASLength.Zero || descentDistance.IsZero()) {
                // No descent - calculate flightlevel as part of cruise
                return routePointFlightlevel;
            }

            // The scale factor is the point's offset from top of descent, divided by the descent
            // length, applied to the point's own FL.
            if (routePoint.Distance_accumulated > descentStartDistance.InNauticalMiles()) {
                // Calculate flightlevel relative to the descent start
                var distancePreviousNm = (routePointDistance - descentStartDistance.InNauticalMiles()) / descentDistance.InNauticalMiles();
                return (int)Math.Round(routePointFlightlevel - routePointFlightlevel * (distancePreviousNm), 0);
            }
            // Calculate flightlevel as part of cruise
            return routePointFlightlevel;
        }

        /// <summary>
        /// Creates a GridMoraRouteSegment instance representing the line segmnet between two ResolvedATCRoutePoint instances
        /// </summary>
        /// <param name="fromPoint">From point</param>
        /// <param name="toPoint">To point</param>
        protected GridMoraRouteSegment CreateGridMoraRouteSegment(ResolvedATCRoutePoint fromPoint, ResolvedATCRoutePoint toPoint) {
            // Route points carry plain nautical-mile doubles and FL strings. They are wrapped into
            // ASLength and integer levels so segment tests can compare them with ASLength
            // distances.
            var fromGridMoraPoint = new GridMoraPoint(fromPoint.Identifier, new ASSphereCoord2D(fromPoint.Lat, fromPoint.Lon),
                                                      ASLength.Create(new NauticalMile(), fromPoint.Distance_accumulated),
                                                      ASLength.Create(new NauticalMile(), fromPoint.Distance_previous),
                                                      GetFlightlevelAsInteger(fromPoint.FL));
            var toGridMoraPoint = new GridMoraPoint(toPoint.Identifier, new ASSphereCoord2D(toPoint.Lat, toPoint.Lon),
                                                    ASLength.Create(new NauticalMile(), toPoint.Distance_accumulated), 
                                                    ASLength.Create(new NauticalMile(), toPoint.Distance_previous),
                                                    GetFlightlevelAsInteger(toPoint.FL));
            return new GridMoraRouteSegment(fromGridMoraPoint, toGridMoraPoint);
        }

        /// <summary>
        /// Gets the integer measurement of the specified flight level
        /// </summary>
        /// <param name="flightLevelString">The flight level to get</param>
        /// <returns></returns>
        protected int GetFlightlevelAsInteger(string flightLevelString) {
            // Empty, null or unparseable input yields 0. Callers treat 0 as "no level", for
            // example the filter on currentFlightlevel > 0.
            var flightlevel = 0;
            if (string.IsNullOrEmpty(flightLevelString)) {
                return flightlevel;
            }

            // "FL" is tested before "F" because "FL350" also starts with "F", and Substring(1) of
            // it would fail to parse and give 0.
            if (flightLevelString.StartsWith("FL")) {
                int.TryParse(flightLevelString.Substring(2), out flightlevel);
                return flightlevel;
            }

            if (flightLevelString.StartsWith("F")) {
                int.TryParse(flightLevelString.Substring(1), out flightlevel);
                return flightlevel;
            }

            // A bare number is taken as a flight level unless it is above 1000. In that case it is
            // read as feet and divided by 100. Example: "35000" gives 350, "350" stays 350, "1001"
            // gives 10.
            int.TryParse(flightLevelString, out flightlevel);
            // Exactly 1000 is left unchanged and treated as a flight level.
            if (flightlevel > 1000) {
                flightlevel = (int)Math.Round(flightlevel / 100.0, 0);
            }

            return flightlevel;
        }
        

        /// <summary>
        /// Gets a Grid Mora warning text for the flight starting at the departure airport
        /// </summary>
        /// <param name="invalidGridMoraPointList">A list of InvalidGridMoraPoint instances containing information about violations</param>
        private static string GetGridMoraWarningTextForFlight(List<InvalidGridMoraPoint> invalidGridMoraPointList) {
            // Each merged violation becomes one line, joined with Environment.NewLine and with no
            // trailing separator.
            var warningText = string.Empty;
            if (invalidGridMoraPointList == null || !invalidGridMoraPointList.Any()) {
                return warningText;
            }

            // Adjacent entries with the same level and the same Grid Mora height are merged first,
            // so one continuous stretch is reported once.
            var cleanedInvalidGridMoraPointList = RemoveSequences(invalidGridMoraPointList);

            foreach (var invalidGridMoraPoint in cleanedInvalidGridMoraPointList) {
                if (!string.IsNullOrEmpty(warningText)) {
                    warningText += Environment.NewLine;
                }
                warningText += GetGridMoraWarningText(invalidGridMoraPoint.FromPoint, invalidGridMoraPoint.ToPoint, invalidGridMoraPoint.FlightLevel, invalidGridMoraPoint.GridMora);
            }
            return warningText;
        }

        /// <summary>
        /// The input order must be route order. Merging only joins an entry to the one directly
        /// before it.
        /// </summary>
        private static List<InvalidGridMoraPoint> RemoveSequences(List<InvalidGridMoraPoint> invalidGridMoraPointList) {
            var cleanedList = new List<InvalidGridMoraPoint>();
            if (invalidGridMoraPointList == null || !invalidGridMoraPointList.Any()) {
                return cleanedList;
            }

            InvalidGridMoraPoint currentPoint = null;
            foreach (var nextPoint in invalidGridMoraPointList) {
                // Two entries merge only when the previous end point's name equals the next start
                // point's name, and both the level and the Grid Mora height match. The merged
                // entry keeps the first start point and takes the later end point.
                if (currentPoint != null) {
                    // Do not list a violation twice
                    // If a flight was vioating GridMora from SXA to SRR at FL360 it should not be listed twice
                    // (meaning it would violate GridMora from FL360 to FL370 during climb and then 10 nm on from the top od descent to FL370)
                    if (GetRoutePointName(currentPoint.ToPoint) == GetRoutePointName(nextPoint.FromPoint) &&
                        currentPoint.FlightLevel == nextPoint.FlightLevel &&
                        currentPoint.GridMora.ViolatingGridMora.Height == nextPoint.GridMora.ViolatingGridMora.Height) {
                        // We have a sequence - just change the endpoint
                        currentPoint = new InvalidGridMoraPoint {
                            FlightLevel = currentPoint.FlightLevel,
                            GridMora = currentPoint.GridMora,
                            FromPoint = currentPoint.FromPoint,
                            ToPoint = nextPoint.ToPoint
                        };
                        continue;
                    }
                    // When a run breaks, the run built so far is stored and a new run starts from
                    // nextPoint.
                    cleanedList.Add(currentPoint);
                }
                // After this line currentPoint always holds the run not yet added to cleanedList.
                currentPoint = nextPoint;
            }

            // Need to check the last added to see whether the end point has changed...
            if (!cleanedList.Any() || cleanedList.Last().ToPoint != invalidGridMoraPointList.Last().ToPoint) {
                cleanedList.Add(currentPoint);
            }

            return cleanedList;
        }

        /// <summary>
        /// Gets a Grid Mora warning text
        /// </summary>
        /// <param name="fromPoint">From point</param>
        /// <param name="toPoint">To point</param>
        /// <param name="currentFlightlevel">Flightlevel</param>
        /// <param name="gridMoraViolation">The Grid Mora violation (for violations only)</param>
        private static string GetGridMoraWarningText(ResolvedATCRoutePoint fromPoint, ResolvedATCRoutePoint toPoint, int currentFlightlevel, GridMoraViolation gridMoraViolation) {
            var warningText = string.Empty;
            // Any null part, or a level of 0, gives empty text. The caller's list would then only
            // receive a separator.
            if (fromPoint == null || toPoint == null || currentFlightlevel == 0 || gridMoraViolation == null) {
                return warningText;
            }

            // Flight segment is below Grid Mora - list endpoints and current flight level
            warningText = "From: ";
            warningText += GetRoutePointName(fromPoint);
            warningText += " - To: ";
            warningText += GetRoutePointName(toPoint);
            // The wording follows the phase stored in the violation, not the phase worked out in
            // GetGridMoraResult.
            if (gridMoraViolation.FlightPhase == FlightPhaseCode.ClimbPhase) {
                warningText += " - Climbing to flightlevel: " + (currentFlightlevel);
            } else if (gridMoraViolation.FlightPhase == FlightPhaseCode.DescendPhase) {
                warningText += " - Descending from flightlevel: " + (currentFlightlevel);
            } else {
                warningText += " - Flightlevel: " + (currentFlightlevel);
            }
            // The height is printed as stored on the Grid Mora element, a string, with no unit
            // conversion.
            warningText += " is below Grid MORA: " + gridMoraViolation.ViolatingGridMora.Height;
            return warningText;
        }

        private static string GetRoutePointName(ResolvedATCRoutePoint routePoint) {
            var name = string.Empty;
            if (routePoint == null) {
                return name;
            }

            // Points without an identifier are shown as ICAO coordinates only. Named points are
            // shown as "ID (coords)". RemoveSequences compares these same strings, so a change of
            // format changes merging.
            if (string.IsNullOrEmpty(routePoint.Identifier)) {
                name += new ASSphereCoord2D(routePoint.Lat, routePoint.Lon).ToIcaoString();
            } else {
                name += routePoint.Identifier + " (" + new ASSphereCoord2D(routePoint.Lat, routePoint.Lon).ToIcaoString() + ")";
            }

            return name;
        }

        /// <summary>
        /// Calculates the climb rate
        /// </summary>
        /// <param name="flightlevel">Target flight level</param>
        protected void CalculateClimbRate(int flightlevel) {
            // Set default values
            ClimbRateFeetPerMinute = 1000;
            // These defaults apply when there is no aircraft data, when the calculation returns
            // null, or when it throws. Only then do they stay in effect.
            ClimbRateFeetPerNM = 200;
            if (AircraftDataUtililies == null) {
                return;
            }
            try {
                // Calculate climb rate
                var climbRate = AircraftDataUtililies.CalculateClimbRate(flightlevel);
                if (climbRate == null) {
                    ASLogManager.Instance.GetLogger(typeof(MGridMoraCalculator)).DebugFormat("Error calculating Grid Mora - Could not calculate climb rate");
                    return;
                }

                // Both climb values are replaced together, so they always come from the same
                // source.
                ClimbRateFeetPerMinute = climbRate.ClimbRateFeetPerMinute;
                ClimbRateFeetPerNM = climbRate.ClimbRateFeetPerNM;
            } catch (Exception ex) {
                ASLogManager.Instance.GetLogger(typeof(MGridMoraCalculator)).DebugFormat("An error occurred during calculation of climb rate for flight: {0}", ex);
            }
        }

        /// <summary>
        /// Calculates the descent rate
        /// </summary>
        /// <param name="flightlevel">Target flight level</param>
        protected void CalculateDescentRate(int flightlevel) {
            // Set default values
            DescentRateFeetPerMinute = 1000;
            // Unlike climb, no per-NM default is set here. On fallback, DescentRateFeetPerNM keeps
            // whatever value it had before.
            if (AircraftDataUtililies == null) {
                return;
            }
            try {
                // Calculate descent rate
                var descentRate = AircraftDataUtililies.CalculateDescentRate(flightlevel);
                if (descentRate == null) {
                    ASLogManager.Instance.GetLogger(typeof(MGridMoraCalculator)).DebugFormat("Error calculating Grid Mora - Could not calculate descent rate");
                    return;
                }

                // Both descent values are replaced together only on success.
                DescentRateFeetPerMinute = descentRate.DescentRateFeetPerMinute;
                DescentRateFeetPerNM = descentRate.DescentRateFeetPerNM;
            } catch (Exception ex) {
                ASLogManager.Instance.GetLogger(typeof(MGridMoraCalculator)).DebugFormat("An error occurred during calculation of descent rate for flight: {0}", ex);
            }
        }

        /// <summary>
        /// Calculates the distance between two spherical coordinates
        /// </summary>
        /// <param name="fromPosition">From position</param>
        /// <param name="toPosition">To position</param>
        protected static ASLength CalculateDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition) {
            // The false argument is passed through to CalcDistanceTo, and the result is read as
            // nautical miles.
            return ASLength.Create(new NauticalMile(), fromPosition.CalcDistanceTo(toPosition, false));
        }

        /// <summary>
        /// Gets whether the segment is part of the departure procedure (no Grid Mora should be calculated as Grid Mora only applies to the segments after the departure procedure)
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="departureProcedureDistance">The departure procedure distance</param>
        protected bool IsDepartureProcedureSegment(GridMoraRouteSegment routeSegment, ASLength departureProcedureDistance) {
            // The comparison is strict. With a zero SID distance no segment counts as departure
            // procedure. A segment ending exactly at the SID end is not one either.
            return routeSegment.ToPoint.AccumulatedDistance < departureProcedureDistance;
        }

        /// <summary>
        /// Gets whether the segment is the departure procedure and the cruise segments
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="departureProcedureDistance">The departure procedure distance</param>
        protected bool IsDepartureProcedureAndCruiseSegment(GridMoraRouteSegment routeSegment, ASLength departureProcedureDistance) {
            // The start must lie before the SID end, or be the departure point itself, and the end
            // must lie past it. So the segment crosses the end of the departure procedure.
            return (Math.Abs(routeSegment.FromPoint.AccumulatedDistance.InNauticalMiles()) < double.Epsilon || routeSegment.FromPoint.AccumulatedDistance.InNauticalMiles() < departureProcedureDistance.InNauticalMiles())
                   && routeSegment.ToPoint.AccumulatedDistance.InNauticalMiles() > departureProcedureDistance.InNauticalMiles();
        }

        /// <summary>
        /// Gets whether the segment is part of the cruise (between the departure procedure and the arrival procedure)
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="departureProcedureDistance">The departure procedure distance</param>
        /// <param name="arrivalProcedureDistance">The arrival procedure distance</param>
        protected bool IsCruiseSegment(GridMoraRouteSegment routeSegment, ASLength departureProcedureDistance, ASLength arrivalProcedureDistance) {
            var isCruiseSegment = false;
            // Calculate the start of the arrival procedure...
            var arrivalProcedureDistanceStart = GetArrivalProcedureStartDistance(arrivalProcedureDistance);
            // A start exactly at the SID end already counts as cruise.
            if (routeSegment.FromPoint.AccumulatedDistance < departureProcedureDistance) {
                // Route segment is part of departure procedure - no cruise
                return isCruiseSegment;
            }

            // An end exactly at the arrival start still counts as cruise. This matches the strict
            // > test in IsRoutePointWithinArrivalProcedureDistance.
            if (routeSegment.ToPoint.AccumulatedDistance > arrivalProcedureDistanceStart) {
                // Route segment is part of arrival procedure - no cruise
                return isCruiseSegment;
            }
            return true;
        }

        /// <summary>
        /// Gets whether the specified segment is part of cruise and arrival proceduse
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="arrivalProcedureDistance">The arrival procedure distance</param>
        protected bool IsCruiseAndArrivalProcedureSegment(GridMoraRouteSegment routeSegment, ASLength arrivalProcedureDistance) {
            // The segment must cross into the arrival procedure: its start is outside it and its
            // end is inside.
            return !IsRoutePointWithinArrivalProcedureDistance(routeSegment.FromPoint, arrivalProcedureDistance) && IsRoutePointWithinArrivalProcedureDistance(routeSegment.ToPoint, arrivalProcedureDistance);
        }

        /// <summary>
        /// Gets whether the specified segment is part of arrival proceduse
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="arrivalProcedureDistance">The arrival procedure distance</param>
        protected bool IsArrivalProcedureSegment(GridMoraRouteSegment routeSegment, ASLength arrivalProcedureDistance) {
            var isArrivalProcedureSegment = false;
            if (IsRoutePointWithinArrivalProcedureDistance(routeSegment.FromPoint, arrivalProcedureDistance)
                && IsRoutePointWithinArrivalProcedureDistance(routeSegment.ToPoint, arrivalProcedureDistance)) {
                return true;
            }

            // Check whether the To point is the destination airport point and its distance previous is less than the arrival procedure distance...
            if (routeSegment.ToPoint.Identifier == Route.DestinationAirport.Airport.Identifier && routeSegment.ToPoint.DistanceFromPrevious < arrivalProcedureDistance) {
                return true;
            }

            return isArrivalProcedureSegment;
        }

        /// <summary>
        /// Gets whether the route point is within the arrival procedure distance
        /// </summary>
        /// <param name="routePoint">Route point</param>
        /// <param name="arrivalProcedureDistance">The arrival procedure distance</param>
        private bool IsRoutePointWithinArrivalProcedureDistance(GridMoraPoint routePoint, ASLength arrivalProcedureDistance) {
            // The departure point, at distance 0, is never inside the arrival procedure. This
            // holds even when the arrival distance covers the whole route.
            if (routePoint == null || Math.Abs(routePoint.AccumulatedDistance.InNauticalMiles()) < double.Epsilon) {
                return false;
            }

            // The point must lie strictly past RouteDistance minus the arrival distance.
            return routePoint.AccumulatedDistance > GetArrivalProcedureStartDistance(arrivalProcedureDistance);
        }

        /// <summary>
        /// Gets any Grid Mora violation from the route segment that is part of the departure procedure and cruise segment (the segment must be a departure procedure segment and a cruise segment)
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="departureProcedureDistance">Length of departure procedure</param>
        /// <param name="climbDistance">Distance from departure point to top of climb</param>
        /// <param name="gridMoraList">List of all Grid Mora elements to check</param>
        protected GridMoraViolation GetGridMoraViolationFromDepartureProcedureAndCruiseSegment(GridMoraRouteSegment routeSegment, ASLength departureProcedureDistance, ASLength climbDistance, List<IEGridMora> gridMoraList) {
            // Check status...
            GridMoraViolation gridMoraViolation = null;

            // When top of climb lies past the SID end, the segment is split. The first part, from
            // top of climb onward, is tested at cruise level. The second part, from the SID end,
            // is tested as climb.
            if (departureProcedureDistance < climbDistance) {
                // This is the remaining distance from the segment start to top of climb, measured
                // along the segment.
                var distanceFromDepartureAirportToFirstPoint = climbDistance - routeSegment.FromPoint.AccumulatedDistance;
                // Calculate the position just after departure distance...
                var pointJustAfterDepartureProcedurePositionAndClimb = GetPositionCourseDistance(routeSegment.FromPosition, routeSegment.ToPosition, distanceFromDepartureAirportToFirstPoint);
                var clibSegmentToFirstPoint = new GridMoraRouteSegment(new GridMoraPoint(pointJustAfterDepartureProcedurePositionAndClimb.ToIcaoString(),
                                                                                                pointJustAfterDepartureProcedurePositionAndClimb,
                                                                                                routeSegment.FromPoint.AccumulatedDistance + distanceFromDepartureAirportToFirstPoint,
                                                                                                distanceFromDepartureAirportToFirstPoint,
                                                                                                routeSegment.ToPoint.Flightlevel),
                                                                                                routeSegment.ToPoint); // The current cruise flightlevel...
                // Check whether the Grid Mora elements intersect the cruise segment...
                gridMoraViolation = GetGridMoraViolationFromCruiseSegment(clibSegmentToFirstPoint, gridMoraList);
                if (gridMoraViolation != null && gridMoraViolation.ViolatingGridMora != null) {
                    return gridMoraViolation;
                }

                var firstPointPosition = GetPositionCourseDistance(routeSegment.FromPosition, routeSegment.ToPosition, departureProcedureDistance - routeSegment.FromPoint.AccumulatedDistance);
                var cruiseFlightlevel = routeSegment.ToPoint.Flightlevel;
                // The level at the SID end is interpolated from 0 up to the cruise level over the
                // climb distance.
                var climbDistanceToPosition = GetInterpolatedFlightlevel(0, cruiseFlightlevel, climbDistance, departureProcedureDistance);
                // The distance is measured again geodesically from the start to the computed
                // position, and that value is used for the new point's distances.
                distanceFromDepartureAirportToFirstPoint = CalculateDistance(routeSegment.FromPosition, firstPointPosition);
                var climbSegmentToOriginalFromPoint = new GridMoraRouteSegment(new GridMoraPoint(firstPointPosition.ToIcaoString(),
                                                                                                 firstPointPosition,
                                                                                                 routeSegment.FromPoint.AccumulatedDistance + distanceFromDepartureAirportToFirstPoint,
                                                                                                 distanceFromDepartureAirportToFirstPoint,
                                                                                                 climbDistanceToPosition),
                                                                                                 routeSegment.ToPoint); // The current cruise flightlevel...

                // Check whether the Grid Mora elements intersect the climb segment...
                gridMoraViolation = GetGridMoraViolationFromRouteSegment(climbSegmentToOriginalFromPoint, gridMoraList, FlightPhaseCode.ClimbPhase);
            } else {
                // The climb distance is not greater than the departure procedure - calculate Grid Mora for cruise part of departure procedure segment (the remaining departure procedure part of the route segment)
                // This means that climb violation will not be checked for this route segment...
                var cruiseSegmentDistance = departureProcedureDistance - routeSegment.FromPoint.AccumulatedDistance;
                // Calculate the position at the end of the departure procedure...
                var cruiseSegmentPositionDistance = GetPositionCourseDistance(routeSegment.FromPosition, routeSegment.ToPosition, cruiseSegmentDistance);
                var cruiseSegment = new GridMoraRouteSegment(new GridMoraPoint(cruiseSegmentPositionDistance.ToIcaoString(),
                                                                                                cruiseSegmentPositionDistance,
                                                                                                routeSegment.FromPoint.AccumulatedDistance + cruiseSegmentDistance,
                                                                                                cruiseSegmentDistance,
                                                                                                routeSegment.ToPoint.Flightlevel),
                                                                                                routeSegment.ToPoint); // The current cruise flightlevel...
                
                // Check whether the Grid Mora elements intersect the cruise segment...
                gridMoraViolation = GetGridMoraViolationFromCruiseSegment(cruiseSegment, gridMoraList);
            }

            return gridMoraViolation;
        }

        /// <summary>
        /// Gets any Grid Mora violation from the route segment that is part of cruise segment
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="gridMoraList">List of all Grid Mora elements to check</param>
        protected GridMoraViolation GetGridMoraViolationFromCruiseSegment(GridMoraRouteSegment routeSegment, List<IEGridMora> gridMoraList) {
            // The cruise check is the general segment check with the phase fixed to Cruise, which
            // only affects the warning wording.
            return GetGridMoraViolationFromRouteSegment(routeSegment, gridMoraList, FlightPhaseCode.CruisePhase);
        }

        /// <summary>
        /// Gets any Grid Mora violation from the route segment
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="gridMoraList">List of all Grid Mora elements to check</param>
        /// <param name="flightPhase">Flight phase segment</param>
        protected GridMoraViolation GetGridMoraViolationFromRouteSegment(GridMoraRouteSegment routeSegment, List<IEGridMora> gridMoraList, FlightPhaseCode flightPhase) {
            // Levels come from the segment end points, so callers that split a segment set the
            // level on the synthetic point.
            var fromFlightlevel = routeSegment.FromPoint.Flightlevel;
            var toFlightlevel = routeSegment.ToPoint.Flightlevel;
            // Among the shapes the segment crosses, the highest Grid Mora that the segment is
            // below is chosen. The warning then reports the worst case.
            var violatingGridMora = gridMoraList.Where(g => AreShapesIntersecting(g, routeSegment.Line)).ToList().OrderByDescending(g => g.Height).FirstOrDefault(g => IsFlightEventBelowGridMora(g, routeSegment.FromPosition, fromFlightlevel, routeSegment.ToPosition, toFlightlevel));
            // A violation object is always returned. ViolatingGridMora is null when nothing is
            // breached, and callers must test that property, not the object.
            return new GridMoraViolation(violatingGridMora, flightPhase);
        }

        /// <summary>
        /// Gets any Grid Mora violation from the route segment that is cruise and arrival segment (the segment must be a cruise segment followed by an arrival segment)
        /// </summary>
        /// <param name="routeSegment">Route segment</param>
        /// <param name="departureProcedureDistance">Length of departure procedure</param>
        /// <param name="climbDistance">Distance from departure point to top of climb</param>
        /// <param name="arrivalProcedureDistance">Length of arrival procedure</param>
        /// <param name="descentDistance">Distance from top of descent to target point</param>
        /// <param name="gridMoraList">List of all Grid Mora elements to check</param>
        protected GridMoraViolation GetGridMoraViolationFromCruiseAndArrivalProcedureSegment(GridMoraRouteSegment routeSegment, ASLength departureProcedureDistance, ASLength climbDistance, ASLength arrivalProcedureDistance, ASLength descentDistance, List<IEGridMora> gridMoraList) {
            // Check status...
            GridMoraViolation gridMoraViolation = null;

            // This is RouteDistance minus the arrival procedure length, measured from departure.
            var arrivalProcedureDistanceStart = GetArrivalProcedureStartDistance(arrivalProcedureDistance);
            // When the descent is longer than the arrival procedure, top of descent lies before
            // the arrival start. The segment is then split into a cruise part up to top of descent
            // and a descent part up to the arrival start.
            if (arrivalProcedureDistance < descentDistance) {
                var descentDistanceStart = GetDescentStartDistance(descentDistance);
                // The offset along the segment is top of descent minus the segment's start
                // distance.
                var pointJustAfterDistanceFromClimb = GetPositionCourseDistance(routeSegment.FromPosition, routeSegment.ToPosition, descentDistanceStart - routeSegment.FromPoint.AccumulatedDistance);
                var distanceFromPointJustAfterDistanceFromClimb = CalculateDistance(routeSegment.FromPosition, pointJustAfterDistanceFromClimb);
                var descentSegmentFromFirstPoint = new GridMoraPoint(pointJustAfterDistanceFromClimb.ToIcaoString(),
                                                                       pointJustAfterDistanceFromClimb,
                                                                       routeSegment.FromPoint.AccumulatedDistance + distanceFromPointJustAfterDistanceFromClimb,
                                                                       distanceFromPointJustAfterDistanceFromClimb,
                                                                       routeSegment.FromPoint.Flightlevel);
                var cruiseSegmentToTopOfDescent = new GridMoraRouteSegment(routeSegment.FromPoint,
                                                                                 descentSegmentFromFirstPoint); // The current cruise flightlevel...
                
                // Check whether the Grid Mora elements intersect the cruise segment...
                gridMoraViolation = GetGridMoraViolationFromCruiseSegment(cruiseSegmentToTopOfDescent, gridMoraList);
                if (gridMoraViolation != null && gridMoraViolation.ViolatingGridMora != null) {
                    return gridMoraViolation;
                }

                // In descent - calculate the position at the start of the arrival procedure...
                var secondPointPosition = GetPositionCourseDistance(routeSegment.FromPosition,
                                                                    routeSegment.ToPosition,
                                                                    ASLength.Create(new NauticalMile(), (arrivalProcedureDistanceStart - routeSegment.FromPoint.AccumulatedDistance).InNauticalMiles()));
                // Descent is interpolated from the segment start's level down to 0 over the full
                // descent distance.
                var cruiseFlightlevel = routeSegment.FromPoint.Flightlevel;
                // The distance from top of descent to the arrival start determines how far down
                // the interpolated level has moved.
                var desceentDistanceToPosition = GetInterpolatedFlightlevel(cruiseFlightlevel, 0, descentDistance, CalculateDistance(pointJustAfterDistanceFromClimb,secondPointPosition));
                distanceFromPointJustAfterDistanceFromClimb = CalculateDistance(routeSegment.FromPosition, secondPointPosition);
                var descentPointToSecondPoint = new GridMoraPoint(secondPointPosition.ToIcaoString(),
                                                                   secondPointPosition,
                                                                   routeSegment.FromPoint.AccumulatedDistance + distanceFromPointJustAfterDistanceFromClimb,
                                                                   distanceFromPointJustAfterDistanceFromClimb,
                                                                   desceentDistanceToPosition);
                var descentSegmentToSecondPoint = new GridMoraRouteSegment(descentSegmentFromFirstPoint,
                                                                           descentPointToSecondPoint);
                // Check whether the Grid Mora elements intersect the descent segment...
                gridMoraViolation = GetGridMoraViolationFromRouteSegment(descentSegmentToSecondPoint, gridMoraList, FlightPhaseCode.DescendPhase);
            } else {
                // The descent distance is not greater than the arrival procedure - calculate Grid Mora for cruise part of arrival procedure segment (the remaining arrival procedure part of the route segment)
                // This means that descent violation will not be checked for this route segment...
                var pointJustAfterDistanceFromCruise = GetPositionCourseDistance(routeSegment.FromPosition,
                                                                   routeSegment.ToPosition,
                                                                   ASLength.Create(new NauticalMile(), (arrivalProcedureDistanceStart - routeSegment.FromPoint.AccumulatedDistance).InNauticalMiles()));
                var distanceFromPointJustAfterDistanceFromCruise = CalculateDistance(routeSegment.FromPosition, pointJustAfterDistanceFromCruise);
                var cruiseSegmentFromBeginningOfArrivalProcedure = new GridMoraPoint(pointJustAfterDistanceFromCruise.ToIcaoString(),
                                                                                       pointJustAfterDistanceFromCruise,
                                                                                       routeSegment.FromPoint.AccumulatedDistance + distanceFromPointJustAfterDistanceFromCruise,
                                                                                       distanceFromPointJustAfterDistanceFromCruise,
                                                                                       routeSegment.FromPoint.Flightlevel);
                var cruiseSegmentToBeginningOfArrivalProcedure = new GridMoraRouteSegment(routeSegment.FromPoint,
                                                                                 cruiseSegmentFromBeginningOfArrivalProcedure); // The current cruise flightlevel...
                
                // Check whether the Grid Mora elements intersect the cruise segment...
                gridMoraViolation = GetGridMoraViolationFromCruiseSegment(cruiseSegmentToBeginningOfArrivalProcedure, gridMoraList);
            }

            return gridMoraViolation;
        }

        /// <summary>
        /// Gets the interpolated flignt level
        /// </summary>
        /// <param name="startFlightlevel">Starting flightlevel</param>
        /// <param name="endFlightlevel">Ending flightlevel</param>
        /// <param name="totalDistance">Total distance</param>
        /// <param name="distance">Distance to calculate flightlevel as offset from "distance"</param>
        protected int GetInterpolatedFlightlevel(int startFlightlevel, int endFlightlevel, ASLength totalDistance, ASLength distance) {
            // A zero total or zero offset returns the start level. This also guards the division
            // below.
            if (Math.Abs(totalDistance.InNauticalMiles()) < double.Epsilon || Math.Abs(distance.InNauticalMiles()) < double.Epsilon) {
                return startFlightlevel;
            }

            // An offset past the total is clamped to the end level.
            if (distance > totalDistance) {
                return endFlightlevel;
            }

            double flightlevelDifference = endFlightlevel - startFlightlevel;
            if (Math.Abs(flightlevelDifference) < double.Epsilon) {
                return startFlightlevel;
            }

            var interpolatedFactor = distance.InNauticalMiles()/totalDistance.InNauticalMiles();

            // The level is interpolated linearly and rounded half away from zero. Example: start
            // 0, end 350, total 100 NM, offset 40 NM gives 140. Offset 1 NM gives 3.5, which
            // rounds to 4.
            return (int)Math.Round(startFlightlevel + flightlevelDifference * interpolatedFactor, 0, MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// Gets the distance from departure where the arrival procedure starts
        /// </summary>
        /// <param name="arrivalProcedureDistance">Length of arrival procedure</param>
        protected ASLength GetArrivalProcedureStartDistance(ASLength arrivalProcedureDistance) {
            // The result can be negative when the arrival procedure is longer than RouteDistance.
            // RouteDistance must already be set.
            return RouteDistance - arrivalProcedureDistance;
        }

        /// <summary>
        /// Gets the distance from departure where the descent starts
        /// </summary>
        /// <param name="descentDistance">Length of descent</param>
        protected ASLength GetDescentStartDistance(ASLength descentDistance) {
            // The result can be negative when the descent is longer than the route.
            // GetFlightlevelForDescentPoint tests for this case.
            return RouteDistance - descentDistance;
        }

        /// <summary>
        /// Gets whether the flight event (=drawn segment) is below the Grid Mora line during descent/climb
        /// </summary>
        /// <param name="gridMora">Grid Mora to check against (=drawn line)</param>
        /// <param name="fromPosition">From position</param>
        /// <param name="fromFlightlevel">From flightlevel</param>
        /// <param name="toPosition">To position</param>
        /// <param name="toFlightlevel">To flightlevel</param>
        protected bool IsFlightEventBelowGridMora(IEGridMora gridMora, ISphericalCoordinate fromPosition, int fromFlightlevel, ISphericalCoordinate toPosition, int toFlightlevel) {
            // Positions are only null-checked here. The test uses levels alone, not geometry.
            if (gridMora == null || fromPosition == null || toPosition == null) {
                return false;
            }

            var gridMoraHeight = 0;
            // A height that cannot be parsed stays 0, so no level is below it and the element
            // never produces a violation.
            int.TryParse(gridMora.Height, out gridMoraHeight);

            // Check whether either end of the segment is below the Grid Mora
            if (fromFlightlevel < gridMoraHeight || toFlightlevel < gridMoraHeight) {
                return true;
            }
            return false;
        }

        /// <summary>
        /// This caches the built path between calls. GetGridMoraResult iterates it, and
        /// CalculateRouteDistance reads it.
        /// </summary>
        private GridMoraRoutePath _gridMoraRoutePath { get; set; }

        /// <summary>
        /// Gets the route path as a spatial shape
        /// </summary>
        /// <param name="flightRoute"></param>
        /// <returns></returns>
        protected SqlGeography GetSpatialPath(EFlightRoute flightRoute) {
            if (flightRoute == null) {
                return null;
            }

            // The cache is reused only while it still matches the route's SID, STAR, approach and
            // resolved start and end.
            if (_gridMoraRoutePath != null && _gridMoraRoutePath.SpatialPath != null && !ShouldResetSpatialPath()) {
                // Return current spatial path
                return _gridMoraRoutePath.SpatialPath;
            }

            if (flightRoute.ResolvedAtcRoute == null || flightRoute.ResolvedAtcRoute.Route == null || !flightRoute.ResolvedAtcRoute.Route.Any()) {
                // Resolution happens only when no resolved points exist. If it fails, the check
                // below returns null.
                ResolveATCRoute(flightRoute);
            }

            if (flightRoute.ResolvedAtcRoute == null || flightRoute.ResolvedAtcRoute.Route == null || !flightRoute.ResolvedAtcRoute.Route.Any()) {
                return null;
            }

            // The path is rebuilt from the complete route, and both the cached path and the
            // distance source change together.
            _gridMoraRoutePath = new GridMoraRoutePath(flightRoute.GetCompleteRoutePath());
            return _gridMoraRoutePath.SpatialPath;
        }

        /// <summary>
        /// Reads Route, so Route must be set before GetSpatialPath uses the cache.
        /// </summary>
        private bool ShouldResetSpatialPath() {
            if (_gridMoraRoutePath == null) {
                return true;
            }

            // With a SID, every SID point must appear in the cached path. Without one, the first
            // two points must match the resolved route instead.
            if (Route.SID != null && !DoesGridMoraRoutePathIncludeSid()) {
                return true;
            }

            if (Route.STAR != null && !DoesGridMoraRoutePathIncludeStar()) {
                return true;
            }

            if (Route.Approach != null && !DoesGridMoraRoutePathIncludeApproach()) {
                return true;
            }

            if (Route.SID == null && !DoesGridMoraRoutePathMatchResolvedRouteStart()) {
                return true;
            }

            // End matching is used only when neither a STAR nor an approach is present to check
            // against.
            if (Route.STAR == null && Route.Approach == null && !DoesGridMoraRoutePathMatchResolvedRouteEnding()) {
                return true;
            }

            return false;
        }

        private bool DoesGridMoraRoutePathMatchResolvedRouteEnding() {
            // Both sides empty counts as a match. An empty cache against a non-empty route falls
            // through to the comparisons below.
            if (_gridMoraRoutePath == null || _gridMoraRoutePath.CompleteRoutePath == null || !_gridMoraRoutePath.CompleteRoutePath.Any()) {
                if (Route.ResolvedAtcRoute == null || Route.ResolvedAtcRoute.Route == null || !Route.ResolvedAtcRoute.Route.Any()) {
                    return true;
                }
            }

            if (Route.ResolvedAtcRoute == null || Route.ResolvedAtcRoute.Route == null || !Route.ResolvedAtcRoute.Route.Any()) {
                return false;
            }

            var gridMoraRoutePath = _gridMoraRoutePath.CompleteRoutePath.ToList();
            var resolvedAtcRoutePath = Route.ResolvedAtcRoute.Route.ToList();

            // Last point...
            if (!ArePointsEqual(gridMoraRoutePath.LastOrDefault(), resolvedAtcRoutePath.LastOrDefault())) {
                return false;
            }

            // Second-to-last point...
            if (gridMoraRoutePath.Count > 1 && resolvedAtcRoutePath.Count > 1 && !ArePointsEqual(gridMoraRoutePath.Take(gridMoraRoutePath.Count - 1).LastOrDefault(), resolvedAtcRoutePath.Take(resolvedAtcRoutePath.Count - 1).LastOrDefault())) {
                return false;
            }

            return true;
        }

        private bool DoesGridMoraRoutePathMatchResolvedRouteStart() {
            if (_gridMoraRoutePath == null || _gridMoraRoutePath.CompleteRoutePath == null || !_gridMoraRoutePath.CompleteRoutePath.Any()) {
                if (Route.ResolvedAtcRoute == null || Route.ResolvedAtcRoute.Route == null || !Route.ResolvedAtcRoute.Route.Any()) {
                    return true;
                }
            }

            if (Route.ResolvedAtcRoute == null || Route.ResolvedAtcRoute.Route == null || !Route.ResolvedAtcRoute.Route.Any()) {
                return false;
            }

            var gridMoraRoutePath = _gridMoraRoutePath.CompleteRoutePath.ToList();
            var resolvedAtcRoutePath = Route.ResolvedAtcRoute.Route.ToList();

            // First point...
            if (!ArePointsEqual(gridMoraRoutePath.FirstOrDefault(), resolvedAtcRoutePath.FirstOrDefault())) {
                return false;
            }

            // Second point...
            if (gridMoraRoutePath.Count > 1 && resolvedAtcRoutePath.Count > 1 && !ArePointsEqual(gridMoraRoutePath.Skip(1).FirstOrDefault(), resolvedAtcRoutePath.Skip(1).FirstOrDefault())) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Two nulls are equal. Otherwise points match on Identifier alone, so unnamed points with
        /// empty or null identifiers match each other.
        /// </summary>
        private bool ArePointsEqual(ResolvedATCRoutePoint firstPoint, ResolvedATCRoutePoint secondPoint) {
            if (firstPoint == null && secondPoint == null) {
                return true;
            }

            if (firstPoint == null || secondPoint == null) {
                return false;
            }

            return firstPoint.Identifier == secondPoint.Identifier;
        }

        private bool DoesGridMoraRoutePathIncludeSid() {
            if (_gridMoraRoutePath == null || _gridMoraRoutePath.CompleteRoutePath == null || !_gridMoraRoutePath.CompleteRoutePath.Any()) {
                return false;
            }

            // A procedure with no points cannot be checked, so it counts as included.
            if (Route.SID == null || Route.SID.Path == null || Route.SID.Path.Points == null || !Route.SID.Path.Points.Any()) {
                return true;
            }

            foreach (var sidPoint in Route.SID.Path.Points) {
                // Membership is by identifier anywhere in the path. Order is not checked.
                if (!_gridMoraRoutePath.CompleteRoutePath.Any(p => p.Identifier == sidPoint.Identifier)) {
                    return false;
                }
            }
            return true;
        }

        private bool DoesGridMoraRoutePathIncludeStar() {
            if (_gridMoraRoutePath == null || _gridMoraRoutePath.CompleteRoutePath == null || !_gridMoraRoutePath.CompleteRoutePath.Any()) {
                return false;
            }

            if (Route.STAR == null || Route.STAR.Path == null || Route.STAR.Path.Points == null || !Route.STAR.Path.Points.Any()) {
                return true;
            }

            foreach (var starPoint in Route.STAR.Path.Points) {
                if (!_gridMoraRoutePath.CompleteRoutePath.Any(p => p.Identifier == starPoint.Identifier)) {
                    return false;
                }
            }
            return true;
        }

        private bool DoesGridMoraRoutePathIncludeApproach() {
            if (_gridMoraRoutePath == null || _gridMoraRoutePath.CompleteRoutePath == null || !_gridMoraRoutePath.CompleteRoutePath.Any()) {
                return false;
            }

            if (Route.Approach == null || Route.Approach.Path == null || Route.Approach.Path.Points == null || !Route.Approach.Path.Points.Any()) {
                return true;
            }

            foreach (var approachPoint in Route.Approach.Path.Points) {
                if (!_gridMoraRoutePath.CompleteRoutePath.Any(p => p.Identifier == approachPoint.Identifier)) {
                    return false;
                }
            }
            return true;
        }

        private void ResolveATCRoute(EFlightRoute route) {
            // NavLookUpService is keyed by DepartureTime, so DepartureTime must be set before
            // resolution.
            var resolver = new ATCRouteResolverManager(NavLookUpService);
            var atcRoutePartWithoutSidStar = string.Empty;
            try {
                atcRoutePartWithoutSidStar = route.ATCRouteWithoutSIDSTAR;
                // Both SID and STAR are chosen with the Best strategy.
                var sidStarInfo = new SidStarInfo { SidStrategy = SidStarStrategyType.Default, StarStrategy = SidStarStrategyType.Default };
                var result = resolver.ResolveAtcRoute(route.DepartureAirport.Airport.Identifier, route.DestinationAirport.Airport.Identifier, atcRoutePartWithoutSidStar, route.FlightLevel, sidStarInfo);
                // The FIR list depends on DepartureTime as well.
                var firs = resolver.GetFirListFromResolvedRoute(DepartureTime, result);
                route.SetResolvedAtcRoute(result.ResolvedRoute, firs);
            } catch (Exception ex) {
                // Just log the message - throw from calling method if needed
                ASLogManager.Instance.GetLogger(typeof(MGridMoraCalculator)).Debug("ATC route " + atcRoutePartWithoutSidStar + " could not be resolved.", ex);
            }
        }

        /// <summary>
        /// Gets whether the Grid Mora intersects the route segment as lines or polygons
        /// </summary>
        /// <param name="gridMora">GridMora element to intersect with</param>
        /// <param name="line">The line to intersect with</param>
        protected bool AreShapesIntersecting(IEGridMora gridMora, SqlGeography line) {
            // Null inputs or a shape-less Grid Mora count as no intersection, so such an element
            // is never reported.
            if (gridMora == null || line == null) {
                return false;
            }

            var gridMoraShape = gridMora.GetSpatialShape();
            if (gridMoraShape == null) {
                return false;
            }

            // STIntersects returns SqlBoolean. IsTrue maps a null result to false.
            return gridMoraShape.STIntersects(line).IsTrue;
        }

        /// <summary>
        /// Gets the position along the course distance
        /// </summary>
        /// <param name="fromPos">From location</param>
        /// <param name="toPos">To location</param>
        /// <param name="distance">Distance</param>
        protected ASSphereCoord2D GetPositionCourseDistance(ISphericalCoordinate fromPos, ISphericalCoordinate toPos, ASLength distance) {
            var from = new clsPosition(fromPos.Latitude, fromPos.Longitude);
            var to = new clsPosition(toPos.Latitude, toPos.Longitude);
            // The position is found along the initial course from fromPos toward toPos, so toPos
            // sets only the direction and not a limit on distance.
            var course = from.CourseTo(to);

            var calcCoord = from.DistanceCourse(distance.In(new NauticalMile()), course);

            return new ASSphereCoord2D(calcCoord.Latitude, calcCoord.Longitude);
        }

        /// <summary>
        /// Gets the departure procedure length from the flight route (= Sid distance)
        /// </summary>
        /// <param name="flightRoute">The flight route</param>
        protected ASLength CalculateDepartureProcedureDistance(EFlightRoute flightRoute) {
            // No SID means a zero departure procedure. Then no segment counts as departure
            // procedure.
            if (flightRoute == null || flightRoute.SID == null) {
                return ASLength.Zero;
            }

            return flightRoute.SID.Distance;
        }

        /// <summary>
        /// Gets the arrival procedure length from the flight route (= Star and Approach distance)
        /// </summary>
        /// <param name="flightRoute">The flight route</param>
        protected ASLength CalculateArrivalProcedureDistance(EFlightRoute flightRoute) {
            // No STAR and no approach means a zero arrival procedure.
            if (flightRoute == null || (flightRoute.STAR == null && flightRoute.Approach == null)) {
                return ASLength.Zero;
            }

            if (flightRoute.Approach == null && flightRoute.STAR != null) {
                return flightRoute.STAR.Distance;
            }

            if (flightRoute.STAR == null && flightRoute.Approach != null) {
                return flightRoute.Approach.Distance;
            }

            return GetCombinedDistance(flightRoute.STAR, flightRoute.Approach);
        }

        /// <summary>
        /// Returns the combined distance of the star and approach
        /// </summary>
        /// <param name="star">The star</param>
        /// <param name="approach">The approach</param>
        private ASLength GetCombinedDistance(ISidStarWrapper star, ISidStarWrapper approach) {
            // When both exist but either path or its point list is null, the combined distance is
            // 0, not the sum.
            if (star == null || star.Path == null || star.Path.Points == null || approach == null || approach.Path == null || approach.Path.Points == null) {
                return ASLength.Zero;
            }

            // A STAR with no parsed points cannot be joined at a fix, so the two stored distances
            // are added.
            if (!star.Path.Points.Any()) {
                // Star information has not been parsed - return the distance from the approach elements
                return star.Distance + approach.Distance;
            }

            if (star.IsStarConnectedToApproach(approach)) {
                var commonPoint = GetCommonPoint(star, approach);

                // Without a shared fix, the stored distances are added, as in the unparsed case.
                if (commonPoint == null) {
                    // There are no match between first point for approach point and star points - the connection can be wrong - calculate distance from star and approach data only...
                    return star.Distance + approach.Distance;
                }

                // When a shared fix exists, the STAR is counted only up to it, and the approach is
                // measured from it onward.
                var starDistance = star.DistanceToApproachFix(commonPoint);
                var approachDistance = approach.GetIntermediateDistance(commonPoint);
                return starDistance + approachDistance;
            }

            return star.CalculateNonConnectedStarApproachDistance(approach);
        }

        private IPoint GetCommonPoint(ISidStarWrapper star, ISidStarWrapper approach) {
            // The STAR is scanned from its last point backward, so the shared fix closest to the
            // STAR end wins.
            var reversedStarPointList = star.Path.Points.ToList();
            reversedStarPointList.Reverse();
            ESIDSTARPoint commonPoint = null;
            foreach (var point in reversedStarPointList) {
                commonPoint = approach.Path.Points.FirstOrDefault(p => p.Identifier == point.Identifier);
                if (commonPoint != null) {
                    break;
                }
            }

            return commonPoint;
        }

        /// <summary>
        /// Calculates the distance from the departure to the destination airport for the flight route
        /// </summary>
        protected ASLength CalculateRouteDistance() {
            var routeDistance = ASLength.Zero;
            if (Route == null) {
                return routeDistance;
            }

            // An empty or missing path gives 0. The arrival and descent starts then become
            // negative or 0.
            if (_gridMoraRoutePath == null || _gridMoraRoutePath.CompleteRoutePath == null || !_gridMoraRoutePath.CompleteRoutePath.Any()) {
                return routeDistance;
            }

            // The route length is the accumulated distance of the last path point, in nautical
            // miles.
            routeDistance = ASLength.Create(new NauticalMile(), _gridMoraRoutePath.CompleteRoutePath.Last().Distance_accumulated);
            return routeDistance;
        }

        /// <summary>
        /// Gets the NavLookupService for a given date
        /// Smart getter
        /// </summary>
        public IPPS8NavLookupService NavLookUpService {
            get {
                // The lock keeps concurrent callers from replacing the service at the same time.
                lock (m_NavLookupServiceLockObject) {
                    // The service is rebuilt when missing or not valid for the current
                    // DepartureTime, so a changed DepartureTime can swap it.
                    if (m_NavLookupService == null || !m_NavLookupService.IsValid(DepartureTime)) {
                        m_NavLookupService = global::NavLookup.NavLookupService.Instance(DepartureTime, User);
                    }
                    return m_NavLookupService;
                }
            }
        }
    }
}
