/*
 * Copies alternate routing into an FLTFile, writes per-compartment mass lists, and turns resolved
 * ATC route points into FLTRoutePoint rows. GetFLTFileAlternatesRouteData handles each alternate
 * the same way: it takes procedure data from GetFLTSIDSTARRouteData, builds two point lists, and
 * copies the results into that alternate's FLTFile fields. GetFLTRoute walks the resolved points
 * in order and keeps a running distance. For each point it calls GetPositionNavPoint once and
 * passes the result to the name, FIR, ICAO area code and magnetic variation getters, so a matching
 * navigation database waypoint overrides the route's own values. The navigation repository is
 * fetched per call for the given date.
 */
using System;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using System.Linq;
using System.Globalization;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Domain.ASRoute.Entity;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using NavLookup;
using SelnoTix.NavigationDatabase.Interfaces;
using global::SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    public partial class PPSEXECalculationDataHelper : IPPSEXECalculationDataHelper
    {
        
        #region calculation data handling
        #region route and waypoint handling

        /// <summary>
        /// Adds Route, routing, SID, STAR and waypointlist for primary and alternate routing to fTLFile.
        /// </summary>
        /// <param name="flightSpec">flightspec to retrieve alternate routing</param>
        /// <param name="fltFile">fltfile to link with calculated data</param>
        private void GetFLTFileAlternatesRouteData(EFlightSpecification flightSpec, FLTFile fltFile)
        {
            // A null specification leaves the file untouched, so none of the alternate fields
            // below are set.
            if (flightSpec == null)
                return;

            
            // dateToUse is the latest of estimated arrival, scheduled arrival and departure. For
            // example, ETA 10:00, STA 10:15 and departure 08:00 give 10:15. It is the date passed
            // to every procedure and waypoint lookup for ALT1 and ALT2.
            DateTime dateToUse = flightSpec.EstimatedArrivalTime;
            if (flightSpec.ScheduledTimeOfArrival > dateToUse)
                dateToUse = flightSpec.ScheduledTimeOfArrival;
            if(flightSpec.DepartureTime > dateToUse)
                dateToUse = flightSpec.DepartureTime;

            // Route data is written only when an alternate is set. If the alternate is set but has
            // no route, only ATCA1 is filled, with the direct-routing string, and every other ALT1
            // field stays as it was.
            if (flightSpec.ALT1 != null)
            {
                if (flightSpec.ALT1Route == null)
                {
                    fltFile.ATCA1 = EFlightRoute.DCTString;
                }
                else
                {
                    // RouteSource may be null, so the source name is null-propagated, and the
                    // company-route check below tests for null before calling Equals.
                    fltFile.Alt1RouteSource = flightSpec.ALT1Route.RouteSource?.ToString();
                    if (flightSpec.ALT1Route.RouteSource != null && flightSpec.ALT1Route.RouteSource.Equals(ERouteSource.CompanyRouteSource))
                    {
                        // For company routes the FMS id, name and remarks come from the
                        // ECompanyFlightRoute view of the same route object.
                        var altCompanyRoute = flightSpec.ALT1Route as ECompanyFlightRoute;
                        fltFile.Alt1RouteId = altCompanyRoute.FMSId;
                        fltFile.Alt1RouteName = altCompanyRoute.RouteName;
                        fltFile.Alt1RouteRemark = altCompanyRoute.RouteRemarks;
                    }
                    // A single call returns the ATC route string plus SID, STAR, arrival, runway
                    // and approach details. The fields below copy these one by one.
                    FLTSIDSTARRouteData altRouteData = GetFLTSIDSTARRouteData(flightSpec.ALT1Route, dateToUse);
                    fltFile.ATCA1 = altRouteData.ATCRoute;
                    // The same route and date produce two lists. The waypoint list comes from
                    // GetWaypointListFromATCRoute and the complete path from
                    // GetCompleteRoutePathFromATCRoute. Both are materialised with ToList before
                    // they are stored.
                    var altWaypoints = GetWaypointListFromATCRoute(flightSpec.ALT1Route, dateToUse, flightSpec.User);
                    fltFile.ATCWaypointListAlt1 = altWaypoints.ToList();
                    var altCompleteRouteList = GetCompleteRoutePathFromATCRoute(flightSpec.ALT1Route, dateToUse, flightSpec.User);
                    fltFile.CompleteRoutePathAlt1 = altCompleteRouteList.ToList();
                    fltFile.DEPALT1Id = altRouteData.SIDIdentifier;
                    fltFile.DEPALT1Source = altRouteData.SidSource;
                    fltFile.DEPALT1Points = altRouteData.SIDPoints;
                    // Distances are formatted with the invariant culture, so the file always uses
                    // a dot as decimal separator whatever the machine locale.
                    fltFile.DEPALT1Distance = altRouteData.SIDDistance.ToString(CultureInfo.InvariantCulture);
                    fltFile.DEPTYPEALT1 = altRouteData.DepartureProcedureType;
                    fltFile.STARALT1Id = altRouteData.STARIdentifier;
                    fltFile.STARALT1Source = altRouteData.StarSource;
                    fltFile.ArrivalPointALT1 = altRouteData.ArrivalPointIdentifier;
                    fltFile.ArrivalALT1Info = altRouteData.ArrivalInfo;
                    fltFile.STARALT1Points = altRouteData.STARPoints;
                    fltFile.STARALT1Distance = altRouteData.STARDistance.ToString(CultureInfo.InvariantCulture);
                    fltFile.ALT1Runway = altRouteData.DestinationRunway;
                    fltFile.ApproachALT1Id = altRouteData.ApproachIdentifier;
                    fltFile.ApproachALT1PathIdentifier = altRouteData.ApproachPathIdentifier;
                    fltFile.ApproachALT1Points = altRouteData.ApproachPoints;
                    fltFile.ApproachALT1Distance = altRouteData.ApproachDistance.ToString(CultureInfo.InvariantCulture);
                }
            }
            // Mirrors the ALT1 block field for field but writes the ALT2 and ATCA2 fields.
            if (flightSpec.ALT2 != null)
            {
                if (flightSpec.ALT2Route == null)
                {
                    fltFile.ATCA2 = EFlightRoute.DCTString;
                }
                else
                {
                    fltFile.Alt2RouteSource = flightSpec.ALT2Route.RouteSource?.ToString();
                    if (flightSpec.ALT2Route.RouteSource != null && flightSpec.ALT2Route.RouteSource.Equals(ERouteSource.CompanyRouteSource))
                    {
                        var altCompanyRoute = flightSpec.ALT2Route as ECompanyFlightRoute;
                        fltFile.Alt2RouteId = altCompanyRoute.FMSId;
                        fltFile.Alt2RouteName = altCompanyRoute.RouteName;
                        fltFile.Alt2RouteRemark = altCompanyRoute.RouteRemarks;
                    }
                    FLTSIDSTARRouteData altRouteData = GetFLTSIDSTARRouteData(flightSpec.ALT2Route, dateToUse);
                    fltFile.ATCA2 = altRouteData.ATCRoute;
                    var altWaypoints = GetWaypointListFromATCRoute(flightSpec.ALT2Route, dateToUse, flightSpec.User);
                    fltFile.ATCWaypointListAlt2 = altWaypoints.ToList();
                    var altCompleteRouteList = GetCompleteRoutePathFromATCRoute(flightSpec.ALT2Route, dateToUse, flightSpec.User);
                    fltFile.CompleteRoutePathAlt2 = altCompleteRouteList.ToList();
                    fltFile.DEPALT2Id = altRouteData.SIDIdentifier;
                    fltFile.DEPALT2Source = altRouteData.SidSource;
                    fltFile.DEPALT2Points = altRouteData.SIDPoints;
                    fltFile.DEPALT2Distance = altRouteData.SIDDistance.ToString(CultureInfo.InvariantCulture);
                    fltFile.DEPTYPEALT2 = altRouteData.DepartureProcedureType;
                    fltFile.STARALT2Id = altRouteData.STARIdentifier;
                    fltFile.STARALT2Source = altRouteData.StarSource;
                    fltFile.ArrivalPointALT2 = altRouteData.ArrivalPointIdentifier;
                    fltFile.ArrivalALT2Info = altRouteData.ArrivalInfo;
                    fltFile.STARALT2Points = altRouteData.STARPoints;
                    fltFile.STARALT2Distance = altRouteData.STARDistance.ToString(CultureInfo.InvariantCulture);
                    fltFile.ALT2Runway = altRouteData.DestinationRunway;
                    fltFile.ApproachALT2Id = altRouteData.ApproachIdentifier;
                    fltFile.ApproachALT2PathIdentifier = altRouteData.ApproachPathIdentifier;
                    fltFile.ApproachALT2Points = altRouteData.ApproachPoints;
                    fltFile.ApproachALT2Distance = altRouteData.ApproachDistance.ToString(CultureInfo.InvariantCulture);
                }
            }
            // The DALT block fills the TOALT/TO fields. Unlike ALT1 and ALT2, it sets no runway or
            // departure procedure type.
            if (flightSpec.DALT != null)
            {
                if (flightSpec.DALTRoute == null)
                {
                    fltFile.ATCDALT = EFlightRoute.DCTString;
                    // Returning here ends the method. DALT is handled last, so no later work is
                    // skipped.
                    return;
                }
                var dAlt = flightSpec.DALTRoute;
                // Procedure data for DALT is looked up at the departure time. The waypoint and
                // complete-path lists below still use dateToUse.
                FLTSIDSTARRouteData route = GetFLTSIDSTARRouteData(dAlt, flightSpec.DepartureTime);
                fltFile.ATCDALT = route.ATCRoute;
                IEnumerable<FLTRoutePoint> wayPoints = GetWaypointListFromATCRoute(dAlt, dateToUse, flightSpec.User);

                fltFile.ATCWaypointListDAlt = wayPoints.ToList();

                IEnumerable<FLTRoutePoint> wayCompleteRouteList = GetCompleteRoutePathFromATCRoute(dAlt, dateToUse, flightSpec.User);

                fltFile.CompleteRoutePathDAlt = wayCompleteRouteList.ToList();
                fltFile.DEPTOALTId = route.SIDIdentifier;
                fltFile.DEPTOALTSource = route.SidSource;
                fltFile.DEPTOALTPoints = route.SIDPoints;
                fltFile.DEPTODistance = route.SIDDistance.ToString(CultureInfo.InvariantCulture);
                fltFile.STARTOALTId = route.STARIdentifier;
                fltFile.STARTOALTSource = route.StarSource;
                fltFile.ArrivalPointTOALT = route.ArrivalPointIdentifier;
                fltFile.ArrivalTOALTInfo = route.ArrivalInfo;
                fltFile.STARTTOPoints = route.STARPoints;
                fltFile.STARTODistance = route.STARDistance.ToString(CultureInfo.InvariantCulture);
                fltFile.ApproachTOALTId = route.ApproachIdentifier;
                fltFile.ApproachTOALTPathIdentifier = route.ApproachPathIdentifier;
                fltFile.ApproachTOALTPoints = route.ApproachPoints;
                fltFile.ApproachTOALTDistance = route.ApproachDistance.ToString(CultureInfo.InvariantCulture);
            }
        }

        /// <summary>
        /// Builds CargoMassDistr as one mass per compartment, in list order, converted to the given
        /// unit and separated by single spaces. An empty list gives an empty string, and a null
        /// list leaves the field unchanged.
        /// </summary>
        private void writeCargoWeightDistribution(FLTFile retval, ECargoCompartmentList cargoCompartmentList, IMassUnit unit)
        {
            if (cargoCompartmentList != null)
            {
                string stream = "";
                // The first flag puts the separator only between entries. Three compartments
                // therefore produce "a b c" with no leading or trailing space.
                bool first = true;
                foreach (ECargoCompartment compartment in cargoCompartmentList)
                {
                    ASMass mass = compartment.calculateWeight();
                    if (!first)
                    {
                        stream += " ";
                    }
                    else
                    {
                        first = false;
                    }
                    stream += mass.In(unit).ToString();
                }
                retval.CargoMassDistr = stream;
            }
        }

        /// <summary>
        /// Builds FuelMassDistr the same way as the cargo list, with one converted tank mass per
        /// entry, space separated, in tank order.
        /// </summary>
        private void writeFuelWeightDistribution(FLTFile retval, EFuelTankList fuelTankList, IMassUnit unit)
        {
            if (fuelTankList != null)
            {
                string stream = "";
                bool first = true;
                foreach (EFuelTank compartment in fuelTankList)
                {
                    if (!first)
                    {
                        stream += " ";
                    }
                    else
                    {
                        first = false;
                    }
                    stream += compartment.calculateWeight().In(unit).ToString();
                }
                retval.FuelMassDistr = stream;
            }
        }

        /// <summary>
        /// Builds two parallel space-separated lists with one entry per compartment in the same
        /// order. PaxDistr holds occupied seat counts and PaxMassDistr holds masses. Entry n in
        /// each list therefore refers to the same compartment.
        /// </summary>
        private void writePaxWeightDistribution(FLTFile retval, EPaxCompartmentList paxCompartmentList, IMassUnit unit)
        {
            if (paxCompartmentList != null)
            {
                string streamA = "";
                string streamB = "";
                bool first = true;
                foreach (EPaxCompartment compartment in paxCompartmentList)
                {
                    ASMass mass = compartment.calculateWeight();
                    int pax = compartment.NumberOfOccupiedSeats;

                    if (!first)
                    {
                        streamA += " ";
                        streamB += " ";
                    }
                    else
                    {
                        first = false;
                    }

                    streamA += pax.ToString();
                    // Masses here are converted to pounds with 2 passed to In, whatever unit is
                    // passed in. Commas are replaced so a culture that writes 1234,5 still yields
                    // 1234.5.
                    streamB += mass.In(new Pound(), 2).ToString().Replace(",", ".");
                }
                retval.PaxDistr = streamA;
                retval.PaxMassDistr = streamB;
            }
        }

        /// <summary>
        /// Writes CrewMassDistr with one entry per crew compartment. The interface is cast to
        /// ECrewCompartmentList before it is enumerated.
        /// </summary>
        private void writeCrewWeightDistribution(FLTFile retval, IECrewCompartmentList crewCompartmentList, IMassUnit unit)
        {
            if (crewCompartmentList != null)
            {
                string stream = "";
                bool first = true;
                foreach (ECrewCompartment compartment in crewCompartmentList as ECrewCompartmentList)
                {
                    ASMass mass = compartment.calculateWeight();
                    if (!first)
                    {
                        stream += " ";
                    }
                    else
                    {
                        first = false;
                    }
                    // When LoadType is "3", every crew entry is written as "0". The entry count
                    // still matches the compartment count, so positions in the list stay aligned.
                    if (retval.LoadType == "3") //Paxload, hoffentlich immer richtig.
                    {
                        stream += "0";
                    }
                    else
                    {
                        stream += mass.In(unit).ToString();
                    }
                }
                retval.CrewMassDistr = stream;
            }
        }

        #endregion

        #region calculation data calculation

        /// <summary>
        /// Converts the start coordinate to a clsPosition and delegates to the overload below. Both
        /// overloads return clsPosition.GCDistanceTo, the great-circle distance between the two
        /// points.
        /// </summary>
        private double CalculateDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition)
        {
            clsPosition position1 = new clsPosition(fromPosition.Latitude, fromPosition.Longitude);
            return CalculateDistance(position1, toPosition);
        }
        private double CalculateDistance(clsPosition fromPosition, ISphericalCoordinate toPosition)
        {
            clsPosition position2 = new clsPosition(toPosition.Latitude,toPosition.Longitude);
            return fromPosition.GCDistanceTo(position2);
        }
        #endregion
        #endregion

        #region FLTFile handling
        /// <summary>
        /// Returns the NavLookupService instance for the given date and user.
        /// </summary>
        private IPPS8NavLookupService GetNavLookup(DateTime dateTime, global::ASInterfaces.UserInterfaces.IUser user)
        {
            return global::NavLookup.NavLookupService.Instance(dateTime, user);
        }

        /// <summary>
        /// Converts resolved ATC points into numbered FLTRoutePoint rows. Null points are dropped
        /// first, and a null or empty input gives an empty list. Ids run from 0 in output order. A
        /// point with StayInfo is followed by an extra "TARGET" copy that takes the next Id, so
        /// points A, B (with StayInfo) and C get Ids 0, 1, 2 (the TARGET row) and 3.
        /// </summary>
        private IEnumerable<FLTRoutePoint> GetFLTRoute(IEnumerable<ResolvedATCRoutePoint> atcRoutePoints, EFlightRoute flightRoute, DateTime dateTime, bool isDPPlanningRoute = false)
        {
            var retval = new List<FLTRoutePoint>();
            if (atcRoutePoints == null || !atcRoutePoints.Any())
            {
                return retval;
            }
            int Id = 0;
            var points = atcRoutePoints.Where(a => a != null).ToList();

            // For DP planning routes the first resolved point is left out. If that leaves nothing,
            // an empty list is returned.
            if (isDPPlanningRoute)
            {
                points = points.Skip(1).ToList();
            }

            if (!points.Any())
            {
                return retval;
            }

            // The running totals feed only the DP planning path. The first point keeps dist and
            // accum at 0, and each later point adds its Distance_previous. For legs of 10 and 20
            // this gives a first point at 0/0, a second at 10/10 and a third at 20/30.
            var accumDistance = 0.0;
            var dist = 0.0;
            var accum = 0.0;
            bool first = true;
            foreach (var atcRoutePoint in points)
            {
                if (!first)
                {
                    dist = atcRoutePoint.Distance_previous;
                    accum = accumDistance + atcRoutePoint.Distance_previous;
                }

                // Non-DP routes take both distance strings from GetAtcRouteDistance and
                // GetAtcRouteAccumDistance instead of the running totals.
                var distance = isDPPlanningRoute ? dist.ToString(CultureInfo.InvariantCulture) : GetAtcRouteDistance(atcRoutePoint);
                var accumulatedDistance = isDPPlanningRoute ? accum.ToString(CultureInfo.InvariantCulture) : GetAtcRouteAccumDistance(atcRoutePoint);
                // Looked up once per point and shared by the name, FIR, magnetic variation and
                // ICAO area code getters. Null means the route point's own values are used.
                IPoint positionNavPoint = GetPositionNavPoint(atcRoutePoint, dateTime);
                FLTRoutePoint fLTRoutePoint = new FLTRoutePoint()
                {
                    Id = Id++,
                    PointType = GetPointType(atcRoutePoint, flightRoute),
                    CruiseTable = atcRoutePoint.CruiseTable,
                    Identifier = atcRoutePoint.Identifier,
                    Latitude = atcRoutePoint.Lat.ToString(CultureInfo.InvariantCulture),
                    Longitude = atcRoutePoint.Lon.ToString(CultureInfo.InvariantCulture),
                    Name = GetPointName(atcRoutePoint, positionNavPoint),
                    FIR = GetPointFIR(atcRoutePoint, positionNavPoint),
                    AirwayIdentifier = atcRoutePoint.ConnectionFromPrevious,
                    ConnectionType = atcRoutePoint.ConnectionType.ToString(),
                    Flightlevel = GetAtcRouteFlightlevel(atcRoutePoint),
                    Course = atcRoutePoint.CourseFromPrevious.ToString(CultureInfo.InvariantCulture),
                    Distance = distance,
                    AccumulatedDistance = accumulatedDistance,
                    MagneticVariation = GetPointMagneticVariation(atcRoutePoint, positionNavPoint),
                    MinFlightlevel = atcRoutePoint.LowerLevel.ToString(),
                    MaxFlightlevel = atcRoutePoint.UpperLevel.ToString(),
                    Frequency = GetFrequency(atcRoutePoint, dateTime),
                    IcaoAreaCode = GetPointIcaoAreaCode(atcRoutePoint, positionNavPoint),
                    IsBorderCrossing = atcRoutePoint.IsBorderCrossing ? "true" : "false",
                    
                    FlightRules = atcRoutePoint.FlightRules,

                };
                retval.Add(fLTRoutePoint);
                // accumDistance is advanced only after the row is built, so each point's
                // accumulated value includes its own leg but no later ones.
                accumDistance = accum;
                if (!string.IsNullOrEmpty(atcRoutePoint.StayInfo))
                {
                    var copy = CopyPoint(fLTRoutePoint, Id++, "TARGET");
                    retval.Add(copy);
                }

                first = false;
            }

            return retval;
        }

        /// <summary>
        /// Clones every field of a route point but gives it a new Id and uses ident as both
        /// Identifier and Name. Position, distances and levels are the same as the original's.
        /// </summary>
        private FLTRoutePoint CopyPoint(FLTRoutePoint point, int id, string ident)
        {
            FLTRoutePoint copyPoint = new FLTRoutePoint()
            {
                Id = id,
                PointType = point.PointType,
                CruiseTable = point.CruiseTable,
                Identifier = ident,
                Latitude = point.Latitude,
                Longitude = point.Longitude,
                Name = ident,
                FIR = point.FIR,
                AirwayIdentifier = point.AirwayIdentifier,
                ConnectionType = point.ConnectionType,
                Flightlevel = point.Flightlevel,
                Course = point.Course,
                Distance = point.Distance,
                AccumulatedDistance = point.AccumulatedDistance,
                MagneticVariation = point.MagneticVariation,
                MinFlightlevel = point.MinFlightlevel,
                MaxFlightlevel = point.MaxFlightlevel,
                Frequency = point.Frequency,
                IcaoAreaCode = point.IcaoAreaCode,
                IsBorderCrossing = point.IsBorderCrossing,
                
                FlightRules = point.FlightRules,

            };
            return copyPoint;
        }
        
        /// <summary>
        /// Only identifiers that clsPosition.IsPosition accepts are matched, and any other
        /// identifier returns null. The match compares every repository waypoint's coordinates with
        /// the point's latitude and longitude.
        /// </summary>
        private IPoint GetPositionNavPoint(ResolvedATCRoutePoint atcRoutePoint, DateTime dateTime)
        {
            if (!clsPosition.IsPosition(atcRoutePoint.Identifier))
            {
                return null;
            }

            NavigationRepository navigationRepository = NavigationDataManagerAccessor.Instance(dateTime).Repository;

            var referencePosition = new clsPosition(atcRoutePoint.Lat, atcRoutePoint.Lon);
            var foundPoints = navigationRepository
                .GetAllWaypoints()
                .Where(w => PositionsAreEqual(w.Position, referencePosition))
                .ToList();

            if (!foundPoints.Any())
            {
                return null;
            }

            // When several waypoints lie within the tolerance, the one with the smallest
            // great-circle distance to the reference position is chosen. With a single match that
            // match is returned directly.
            if (foundPoints.Count() != 1)
            {
                return foundPoints.OrderBy(p => CalculateDistance(referencePosition, p.Position)).First();
            }
            return foundPoints.First();
        }
        
        /// <summary>
        /// Name precedence: the matched navigation waypoint's name first, then the route point's
        /// Name if it is not empty, then its Identifier. A null route point gives an empty string.
        /// </summary>
        private string GetPointName(ResolvedATCRoutePoint atcRoutePoint, IPoint positionNavPoint)
        {
            if (atcRoutePoint == null)
            {
                return string.Empty;
            }

            if (positionNavPoint != null)
            {
                return positionNavPoint.Name;
            }

            return !string.IsNullOrEmpty(atcRoutePoint.Name) ? atcRoutePoint.Name : atcRoutePoint.Identifier;
        }

        /// <summary>
        /// FIR comes from the matched navigation waypoint when there is one, and otherwise from the
        /// route point. A null route point gives an empty string.
        /// </summary>
        private string GetPointFIR(ResolvedATCRoutePoint atcRoutePoint, IPoint positionNavPoint)
        {
            if (atcRoutePoint == null)
            {
                return string.Empty;
            }

            if (positionNavPoint != null)
            {
                return positionNavPoint.FIR;
            }

            return atcRoutePoint.FIR;
        }

        /// <summary>
        /// Same precedence as the FIR getter, but it returns the waypoint's ICAO value or the route
        /// point's IcaoAreaCode.
        /// </summary>
        private string GetPointIcaoAreaCode(ResolvedATCRoutePoint atcRoutePoint, IPoint positionNavPoint)
        {
            if (atcRoutePoint == null)
            {
                return string.Empty;
            }

            if (positionNavPoint != null)
            {
                return positionNavPoint.ICAO;
            }

            return atcRoutePoint.IcaoAreaCode;
        }

        /// <summary>
        /// Takes the waypoint's MagneticVariationString when a waypoint was matched, and otherwise
        /// the route point's MagneticVariation string.
        /// </summary>
        private string GetPointMagneticVariation(ResolvedATCRoutePoint atcRoutePoint, IPoint positionNavPoint)
        {
            if (atcRoutePoint == null)
            {
                return string.Empty;
            }

            if (positionNavPoint != null)
            {
                return positionNavPoint.MagneticVariationString;
            }

            return atcRoutePoint.MagneticVariation;
        }

        /// <summary>
        /// Two positions are treated as equal when both latitude and longitude differ by less than
        /// 0.000001, with each axis compared separately.
        /// </summary>
        private bool PositionsAreEqual(ISphericalCoordinate position1, clsPosition position2)
        {
            return Math.Abs(position1.Latitude - position2.Latitude) < 0.000001 &&
                Math.Abs(position1.Longitude - position2.Longitude) < 0.000001;
        }

        /// <summary>
        /// Position and speed-change points never get a frequency, and a null point also returns an
        /// empty string.
        /// </summary>
        private string GetFrequency(ResolvedATCRoutePoint atcRoutePoint, DateTime dateTime)
        {
            if (atcRoutePoint == null || 
                atcRoutePoint.Type == NavPointType.Position ||
                atcRoutePoint.Type == NavPointType.SpeedChange)
            {
                return "";
            }

            NavigationRepository navigationRepository = NavigationDataManagerAccessor.Instance(dateTime).Repository;

            // Candidates are every repository waypoint with the same identifier. None found gives
            // an empty string, and exactly one found gives its frequency.
            var foundPoints = navigationRepository.GetAllWaypointsByIdentifier(atcRoutePoint.Identifier).ToList();

            if (!foundPoints.Any())
            {
                return "";
            }

            if (foundPoints.Count == 1)
            {
                return foundPoints.First().Frequency;
            }

            // When the identifier is ambiguous, a single candidate in the route point's FIR wins.
            var foundMatchingFirPoints = foundPoints.Where(p => p.FIR == atcRoutePoint.FIR).ToList();
            if (foundMatchingFirPoints.Any() && foundMatchingFirPoints.Count == 1)
            {
                return foundMatchingFirPoints.First().Frequency;
            }

            // Otherwise candidates are narrowed by NavPointTypeIsMatch. The FIR matches are used
            // if there are any, and all candidates if not. For example, three waypoints sharing an
            // identifier, two of them in the right FIR, of which one has the right type, yields
            // that one's frequency.
            var foundMatchingPointTypeSource = foundMatchingFirPoints.Any()
                ? foundMatchingFirPoints.Where(p => NavPointTypeIsMatch(p, atcRoutePoint.Type)).ToList()
                : foundPoints.Where(p => NavPointTypeIsMatch(p, atcRoutePoint.Type)).ToList();
            if (foundMatchingPointTypeSource.Any() && foundMatchingPointTypeSource.Count == 1)
            {
                return foundMatchingPointTypeSource.First().Frequency;
            }
            // Still ambiguous or no match after both filters, so no frequency is returned.
            return string.Empty;
        }
        #endregion
    }
}
