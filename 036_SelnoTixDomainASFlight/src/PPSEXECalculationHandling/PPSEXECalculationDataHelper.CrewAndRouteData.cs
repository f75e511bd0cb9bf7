/*
 * Assembles parts of an FLTFile from a flight specification and its aircraft structure. The crew
 * writer packs captain, first officer, cabin attendants, other crew and dispatcher into six
 * parallel semicolon-separated strings with fixed slot positions. The route writer copies ATC
 * route text, waypoint lists, route metadata and the in-flight reclearance decision point. For
 * Main and Recalculate calculations it also writes alternate route data. The weight writer copies
 * contingency, SID/STAR, flight-level and fuel settings, then delegates cargo, fuel, pax and crew
 * distribution in pounds. MergeRoutePaths splices a start path onto an end path at a named
 * decision point.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.Remoting.Channels;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Crew;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Domain.Airport;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Legacy.Navigation;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    public partial class PPSEXECalculationDataHelper : IPPSEXECalculationDataHelper
    {
        /// <summary>
        /// Joins the start path, up to the decision point, to the end path, which is made to begin
        /// with that point. The result falls back to the end path when the start path is null,
        /// lacks the point, or has nothing before it, and is empty when the end path is null. The
        /// caller's endRoutePath list can be changed in place by the insert. Example: start
        /// A,B,DP,C and end X,Y give end DP,X,Y and result A,B,DP,X,Y.
        /// </summary>
        private List<FLTRoutePoint> MergeRoutePaths(List<FLTRoutePoint> startRoutePath,
            List<FLTRoutePoint> endRoutePath, string decisionPointIdentifier)
        {
            var retval = new List<FLTRoutePoint>();
            if (endRoutePath == null)
            {
                return retval;
            }

            if (startRoutePath == null)
            {
                return endRoutePath;
            }
            // The first point whose identifier matches is used as the decision point, and it is
            // also the point inserted into the end path.
            var decisionPoint = this.GetDecisionPoint(startRoutePath, decisionPointIdentifier);
            if (decisionPoint == null)
            {
                return endRoutePath;
            }

            // An empty end path gets no decision point, so in that case the result stops just
            // before it.
            if (endRoutePath.Any() && endRoutePath.First().Identifier != decisionPointIdentifier)
            {
                //There is no way to always know the name of the waypoint prior to the decision point from the EndRoutePath.
                //Adding the decisionPoint to the beginning of this endRoutePath at the minimum creates a complete path. 
                endRoutePath.Insert(0, decisionPoint);
            }

            retval.AddRange(startRoutePath);

            // The match uses identifier and FIR together and takes the last occurrence. The index
            // is never -1, because the decision point itself comes from this list.
            int index = retval.FindLastIndex(p => this.AreSamePoint(p, decisionPoint));

            retval = retval.Take(index).ToList();  //Take out the decision point as well, it will be placed in endRoutePath

            // When the decision point is the first start point, Take(0) leaves nothing, so the end
            // path alone is the whole route.
            if (!retval.Any())
            {
                return endRoutePath;
            }

            retval.AddRange(endRoutePath);

            return retval;
        }

        /// <summary>
        /// Two points are the same only when both Identifier and FIR are equal. A null on either
        /// side, including two nulls, counts as different.
        /// </summary>
        private bool AreSamePoint(FLTRoutePoint point, FLTRoutePoint otherPoint)
        {
            if (point == null || otherPoint == null)
            {
                return false;
            }

            return point.Identifier == otherPoint.Identifier && point.FIR == otherPoint.FIR;
        }

        /// <summary>
        /// Returns the first point whose Identifier equals the given one by ordinal string
        /// equality. Returns null for a null or empty path or when nothing matches.
        /// </summary>
        private FLTRoutePoint GetDecisionPoint(List<FLTRoutePoint> routePath,
             string decisionPointIdentifier)
        {
            if (routePath == null || !routePath.Any())
                return null;

            foreach (var p in routePath)
            {
                if (p.Identifier == decisionPointIdentifier)
                    return p;
            }

            return null;
        }

        /// <summary>
        /// Does nothing if either argument is null. Otherwise it builds the settings from the
        /// specification's user and aircraft and replaces the file's PPSSettings as a whole.
        /// </summary>
        private void SetPPSSettings(FLTFile retval, EFlightSpecification flightSpec)
        {
            if (retval == null || flightSpec == null)
                return;

            var builder = new PPSSettingsBuilder(flightSpec.User, flightSpec.Aircraft);
            var settings = builder.GetAllSettings();
            retval.PPSSettings = ConvertSettings(settings);
        }

        /// <summary>
        /// Copies each non-null setting as a name and value-string pair, with a null value kept as
        /// null.
        /// </summary>
        private PPSFLTSettings ConvertSettings(PPSSettingsCollection settings)
        {
            var retVal = new PPSFLTSettings();
            foreach (var item in settings)
            {
                if (item != null)
                {
                    try
                    {
                        // An exception from Add is written to the console and rethrown, so
                        // conversion stops at the first failing item and no partial result is
                        // returned.
                        retVal.Add(item.Name, item.Value?.ToString());
                    }
                    catch (Exception e)
                    {
                        Console.WriteLine(e);
                        throw;
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Each of the six strings holds one field per slot, each ended by ';'. Slot 1 is the
        /// captain and slot 2 the first officer. Slots 3 to 7 are cabin attendants, padded to five,
        /// and slots 8 and 9 are other crew, padded to two. The dispatcher follows as an
        /// unterminated tenth field. Names, weights, arms, GSM numbers, IDs and roles stay aligned
        /// because every branch appends to all six strings together, except for the dispatcher.
        /// </summary>
        private void GetFLTFileCrew(EFlightSpecification flightSpec, EStructure aircraftStructure, 
            FLTFile retval)
        {
            string crewNames = "";
            string crewWeights = "";
            string crewArms = "";
            string crewGSMNumbers = "";
            string crewIDNumbers = "";
            string crewRoles = "";

            {
                // Only the first captain is used. Member fields are read with ?., so a slot
                // without a crew member still gets an empty field and keeps the later slots in
                // place.
                var captains = aircraftStructure.CrewCompartmentList.GetCrewByType(CrewType.Captain);
                if (captains.Count > 0)
                {
                    var cpt = captains[0];
                    var crewMember = cpt.CrewMember;
                    retval.Captain = crewMember == null ? "" : crewMember.CrewMemberID;
                    // CrewMemberID may itself be null, so this second step turns it into an empty
                    // string.
                    retval.Captain = retval.Captain == null ? "" : retval.Captain;
                    crewNames = crewNames + cpt.CrewMember?.FullName + ";";
                    crewWeights = crewWeights + GetCrewWeight(flightSpec, cpt) + ";";
                    crewArms = crewArms + GetArmByCrewType(aircraftStructure, CrewType.Captain, 
                        cpt.CrewRole.Name) + ";";
                    crewGSMNumbers = crewGSMNumbers + cpt.CrewMember?.GSMNumber + ";";
                    crewIDNumbers = crewIDNumbers + cpt.CrewMember?.IDNumber + ";";
                    crewRoles = crewRoles + cpt.CrewMember?.Role + ";";
                }
                else
                {
                    // Without a captain, an empty slot still holds position 1 so the first officer
                    // stays in slot 2.
                    crewNames += ";";
                    crewWeights += ";";
                    crewArms += ";";
                    crewGSMNumbers += ";";
                    crewIDNumbers += ";";
                    crewRoles += ";";
                }

                var coPilots = aircraftStructure.CrewCompartmentList.GetCrewByType(CrewType.FirstOfficer);
                if (coPilots.Count > 0)
                {
                    var cop = coPilots[0];
                    var crewMember = cop.CrewMember;
                    retval.CoPilot = crewMember == null ? "" : crewMember.CrewMemberID;
                    retval.CoPilot = retval.CoPilot == null ? "" : retval.CoPilot;
                    crewNames = crewNames + cop.CrewMember?.FullName + ";";
                    crewWeights = crewWeights + GetCrewWeight(flightSpec, cop) + ";";
                    crewArms = crewArms + GetArmByCrewType(aircraftStructure, CrewType.FirstOfficer, 
                        cop.CrewRole.Name) + ";";
                    crewGSMNumbers = crewGSMNumbers + cop.CrewMember?.GSMNumber + ";";
                    crewIDNumbers = crewIDNumbers + cop.CrewMember?.IDNumber + ";";
                    crewRoles = crewRoles + cop.CrewMember?.Role + ";";
                }
                else
                {
                    crewNames += ";";
                    crewWeights += ";";
                    crewArms += ";";
                    crewGSMNumbers += ";";
                    crewIDNumbers += ";";
                    crewRoles += ";";
                }

                var cas = aircraftStructure.CrewCompartmentList.GetCrewByType(CrewType.CabinAttendant);
                var i = 1;
                // Every cabin attendant adds a slot, but only the first five also set a
                // CabinAttendantN property.
                foreach (var ca in cas)
                {
                    var crewMember = ca.CrewMember;
                    switch (i)
                    {
                        case 1:
                            retval.CabinAttendant1 = crewMember == null ? "" : crewMember.CrewMemberID;
                            retval.CabinAttendant1 = retval.CabinAttendant1 == null
                                ? ""
                                : retval.CabinAttendant1;
                            break;
                        case 2:
                            retval.CabinAttendant2 = crewMember == null ? "" : crewMember.CrewMemberID;
                            retval.CabinAttendant2 = retval.CabinAttendant2 == null
                                ? ""
                                : retval.CabinAttendant2;
                            break;
                        case 3:
                            retval.CabinAttendant3 = crewMember == null ? "" : crewMember.CrewMemberID;
                            retval.CabinAttendant3 = retval.CabinAttendant3 == null
                                ? ""
                                : retval.CabinAttendant3;
                            break;
                        case 4:
                            retval.CabinAttendant4 = crewMember == null ? "" : crewMember.CrewMemberID;
                            retval.CabinAttendant4 = retval.CabinAttendant4 == null
                                ? ""
                                : retval.CabinAttendant4;
                            break;
                        case 5:
                            retval.CabinAttendant5 = crewMember == null ? "" : crewMember.CrewMemberID;
                            retval.CabinAttendant5 = retval.CabinAttendant5 == null
                                ? ""
                                : retval.CabinAttendant5;
                            break;
                    }

                    crewNames = crewNames + ca.CrewMember?.FullName + ";";
                    crewWeights = crewWeights + GetCrewWeight(flightSpec, ca) + ";";
                    crewArms = crewArms + GetArmByCrewType(aircraftStructure, CrewType.CabinAttendant, 
                        ca.CrewRole.Name) + ";";
                    crewGSMNumbers = crewGSMNumbers + ca.CrewMember?.GSMNumber + ";";
                    crewIDNumbers = crewIDNumbers + ca.CrewMember?.IDNumber + ";";
                    crewRoles = crewRoles + ca.CrewMember?.Role + ";";

                    i += 1;
                }

                // After captain and first officer there are n+2 separators, and Split counts n+3
                // parts. Padding to 8 parts brings the total to 7 separators. Example: two
                // attendants give "C;F;A1;A2;", which is 5 parts, so 3 more ';' are added. With
                // more than five attendants, nothing is added and the later slots shift right.
                if (crewNames.Split(';').Count() < 8)
                {
                    var remainingItems = 8 - crewNames.Split(';').Count();
                    for (var l = 0; l < remainingItems; l++)
                    {
                        crewNames += ";";
                        crewWeights += ";";
                        crewArms += ";";
                        crewGSMNumbers += ";";
                        crewIDNumbers += ";";
                        crewRoles += ";";
                    }
                }

                var others = aircraftStructure.CrewCompartmentList.GetCrewByType(CrewType.Other);
                var k = 1;
                // Every other crew member adds a slot, but only the first two set
                // AdditionalCrewMember1 or AdditionalCrewMember2.
                foreach (var other in others)
                {
                    var crewMember = other.CrewMember;
                    switch (k)
                    {
                        case 1:
                            retval.AdditionalCrewMember1 = crewMember == null
                                ? ""
                                : crewMember.CrewMemberID;
                            retval.AdditionalCrewMember1 = retval.AdditionalCrewMember1 == null
                                ? ""
                                : retval.AdditionalCrewMember1;
                            break;
                        case 2:
                            retval.AdditionalCrewMember2 = crewMember == null
                                ? ""
                                : crewMember.CrewMemberID;
                            retval.AdditionalCrewMember2 = retval.AdditionalCrewMember2 == null
                                ? ""
                                : retval.AdditionalCrewMember2;
                            break;
                    }

                    crewNames = crewNames + other.CrewMember?.FullName + ";";
                    crewWeights = crewWeights + GetCrewWeight(flightSpec, other) + ";";
                    crewArms = crewArms + GetArmByCrewType(aircraftStructure, CrewType.Other, 
                        other.CrewRole.Name) + ";";
                    crewGSMNumbers = crewGSMNumbers + other.CrewMember?.GSMNumber + ";";
                    crewIDNumbers = crewIDNumbers + other.CrewMember?.IDNumber + ";";
                    crewRoles = crewRoles + other.CrewMember?.Role + ";";
                    k += 1;
                }

                // After the first padding there are at least 7 separators. With m others, Split
                // gives 8+m parts. Padding to 10 parts yields 9 separators, so the dispatcher
                // lands in field 10. Example: no others gives 8 parts, and 2 more ';' are added.
                if (crewNames.Split(';').Count() < 10)
                {
                    var remainingItems = 10 - crewNames.Split(';').Count();
                    for (var l = 0; l < remainingItems; l++)
                    {
                        crewNames += ";";
                        crewWeights += ";";
                        crewArms += ";";
                        crewGSMNumbers += ";";
                        crewIDNumbers += ";";
                        crewRoles += ";";
                    }
                }

                // Only names, GSM numbers, IDs and roles receive the dispatcher, with no trailing
                // ';'. Weights and arms end after the ninth separator.
                if (flightSpec.Dispatcher != null)
                {
                    retval.Disp = flightSpec.Dispatcher.CrewMemberID;
                    crewNames = crewNames + flightSpec.Dispatcher.FullName;
                    crewGSMNumbers = crewGSMNumbers + flightSpec.Dispatcher.GSMNumber;
                    crewIDNumbers = crewIDNumbers + flightSpec.Dispatcher.IDNumber;
                    crewRoles = crewRoles + flightSpec.Dispatcher.Role;
                }

                // Both catering values stay empty unless the compartment list has room for
                // catering crew. Then the first compartment that has a catering role supplies the
                // weight and its station value as the arm, formatted with the invariant culture.
                string cateringWeight = string.Empty;
                string cateringArm = string.Empty;
                if (aircraftStructure.CrewCompartmentList.HasRoomFor(CrewType.Catering))
                {
                    foreach (ECrewCompartment comp in (EStructuralItemList<ECrewCompartment>)aircraftStructure
                                 .CrewCompartmentList)
                    {
                        var role = comp.CrewRoles.FirstOrDefault(c => c.Type == CrewType.Catering);
                        if (role != null)
                        {
                            cateringWeight = GetCateringWeight(flightSpec, role);
                            cateringArm = comp.Specification.Station.BaseValue.ToString(CultureInfo
                                .InvariantCulture);
                            break;
                        }
                    }
                }

                // The strings are written to the file only at the end, after all padding, so a
                // partly built layout is never stored.
                retval.CrewNames = crewNames;
                retval.CrewWeights = crewWeights;
                retval.CrewArms = crewArms;
                retval.CrewGSMNumbers = crewGSMNumbers;
                retval.CrewIdNumbers = crewIDNumbers;
                retval.CrewRoles = crewRoles;
                retval.CateringWeight = cateringWeight;
                retval.CateringArm = cateringArm;
            }
        }

        /// <summary>
        /// Only the aircraft source is written here.
        /// </summary>
        private void WriteAircraftData(EFlightSpecification flightSpec, FLTFile retval)
        {
            SetAircraftSource(retval);
        }

        private void SetAircraftSource(FLTFile retval)
        {
            // Every file gets the same constant aircraft source value.
            retval.AircraftSource = "PPS8AC7DB";
        }

        /// <summary>
        /// Fields are written in an order that matters. The ATC route is set first, then
        /// overwritten for a PDP route with its original route text. The route path falls back to a
        /// default path built from the specification when there is no route. The metadata, remarks
        /// and optimization time are written only when a route exists.
        /// </summary>
        private void GetFLTFileRouteData(EFlightSpecification flightSpec, EFlightRoute route, FLTFile fltFile,
            EFlightCalculationType flightCalculationType)
        {
            // A null route or empty ATC text gives the direct-routing string, so ATCRoute is never
            // left empty.
            fltFile.ATCRoute = route == null || string.IsNullOrEmpty(route.ATCRouteWithoutSIDSTAR)
                ? EFlightRoute.DCTString
                : route.ATCRouteWithoutSIDSTAR;
            // The waypoint list is requested even when the route is null. The null route is passed
            // through to GetWaypointListFromATCRoute.
            var atcWaypointList = this.GetWaypointListFromATCRoute(route, flightSpec.DepartureTime,
                flightSpec.User, false);
            fltFile.ATCWaypointList = atcWaypointList.ToList();
            var routePath = route == null
                ? this.GetDefaultRoutePath(flightSpec)
                : this.GetCompleteRoutePathFromATCRoute(route, flightSpec.DepartureTime,
                    flightSpec.User, false);
            fltFile.CompleteRoutePath = routePath.ToList();
            // This check runs after the general assignment, so a PDP route always shows its
            // original ATC route text, or the direct-routing string when that text is empty.
            if (route is EPDPRoute pdpRoute)
            {
                fltFile.ATCRoute = string.IsNullOrEmpty(pdpRoute.GetOriginalATCRouteWithoutSIDSTAR()) 
                    ? EFlightRoute.DCTString
                    : pdpRoute.GetOriginalATCRouteWithoutSIDSTAR();
            }
            fltFile.RouteName = route == null || string.IsNullOrEmpty(route.RouteName)
                ? ""
                : route.RouteName;
            if (route != null)
            {
                fltFile.LastOptimizedRouteTime = "";
                // DateTime.MinValue means no optimization time, and the field then stays empty.
                // Otherwise it is written as 14 digits, from the four-digit year down to the
                // seconds.
                if (!flightSpec.LastOptimizedRouteTime.Equals(DateTime.MinValue))
                {
                    fltFile.LastOptimizedRouteTime =
                        flightSpec.LastOptimizedRouteTime.ToString("yyyyMMddHHmmss");
                }

                // The property pattern is a null check, so RouteSource is only written when a
                // source with a non-empty short name exists.
                if (route.RouteSource is { } && !string.IsNullOrEmpty(route.RouteSource.ShortName))
                {
                    fltFile.RouteSource = route.RouteSource.ShortName;
                }

                fltFile.RouteId = route.FMSId;
                // For company routes, the route's own remarks are used.
                if (route is ECompanyFlightRoute companyRoute)
                {
                    fltFile.RouteRemark = companyRoute.RouteRemarks;
                }

                // A custom route derived from another route takes the remarks of the original when
                // that original is a company route. Otherwise it keeps its own remarks.
                if (route is ECustomFlightRoute { OriginalRoute: { } } flightRoute)
                {
                    if (flightRoute.OriginalRoute is ECompanyFlightRoute originalCompanyRoute)
                    {
                        fltFile.RouteRemark = originalCompanyRoute.RouteRemarks;
                    }
                    else
                    {
                        fltFile.RouteRemark = flightRoute.RouteRemarks;
                    }
                }
            }
            fltFile.IsReclearenceFlight = flightSpec.IsReclearenceFlight;
            // The decision point position is written only for a reclearance flight that has a
            // selected decision point. Otherwise RIFDP is left unchanged.
            if (fltFile.IsReclearenceFlight && flightSpec.ReclearanceInFlightSelectedDecisionPoint != null)
            {
                fltFile.RIFDP = PositionToString(flightSpec.ReclearanceInFlightSelectedDecisionPoint.Position.SpherePos2D);
            }
            // Alternate route data is added only for Main and Recalculate calculation types.
            if (flightCalculationType == EFlightCalculationType.Main || flightCalculationType == EFlightCalculationType.Recalculate)
            {
                GetFLTFileAlternatesRouteData(flightSpec, fltFile);
            }
        }

        /// <summary>
        /// A null coordinate gives an empty string instead of a formatted position.
        /// </summary>
        private string PositionToString(ISphericalCoordinate coordinate, clsPosition.PositionFormats format = clsPosition.PositionFormats.ShortReadable)
        {
            if (coordinate != null)
            {
                return PositionToString(coordinate.Latitude, coordinate.Longitude, format);
            }
            return string.Empty;
        }

        private string PositionToString(double latitude, double longitude, clsPosition.PositionFormats format = clsPosition.PositionFormats.ShortReadable)
        {
            var position = new clsPosition(latitude, longitude);

            // All spaces are removed from the formatted position, so the file gets one compact
            // token.
            return position.ToString(format).Replace(" ", "");
        }
        
        /// <summary>
        /// Nothing at all is written unless the aircraft state is an EAircraftState and its
        /// structure is an EStructure. Each optional specification block is copied only when it is
        /// present. Earlier values on the file are then left as they are.
        /// </summary>
        private void writeWeightDistributionParameters(FLTFile retval,
            EFlightSpecification flightSpec)
        {
            if (!(flightSpec.AircraftState is EAircraftState aircraftState))
            {
                return;
            }

            if (!(aircraftState.Structure is EStructure aircraftStructure))
            {
                return;
            }

            // The FMS upload flag is written as "1" or "0".
            retval.FMS = flightSpec.ShouldUploadFMS ? "1" : "0";

            if (flightSpec.ContigencySpecification != null)
            {
                // These numbers use ToString() without a culture, so their format follows the
                // current thread culture.
                retval.ContigencyPercentage =
                    flightSpec.ContigencySpecification.ContigencyPercentage.ToString();
                retval.CalculateContigencyToAlternates =
                    flightSpec.ContigencySpecification.IncludeContigencencyToAlternates;
                retval.IncludeContigencyTimeInEndurance =
                    flightSpec.ContigencySpecification.IncludeContigencyFuelInEndurance;
                retval.ContingencyFuelIsFixed = flightSpec.ContigencySpecification.ContingencyFuelIsFixed;
                retval.ContingencyMinutesIsLesser = flightSpec.ContigencySpecification.ContingencyMinutesIsLesser;
                retval.ContigencyMinutes = flightSpec.ContigencySpecification.ContigencyMinutes.ToString();
                // Only the DPP contingency specification carries a percentage to the DPP
                // alternate.
                if (flightSpec.ContigencySpecification is EDPPContigencyFuelSpecification cfs)
                {
                    retval.ContingencyPercentageToDPPAlternate = ((EDPPContigencyFuelSpecification)flightSpec.ContigencySpecification).ContigencyPercentageToDPPAlternate.ToString();
                }

                // The minimum contingency fuel is converted into the aircraft type's own weight
                // unit, so it also needs a non-null aircraft.
                if (flightSpec.Aircraft != null)
                {
                    if (flightSpec.ContigencySpecification.MinimumContingencyFuel != null)
                    {
                        retval.MinContigencyFuel = flightSpec.ContigencySpecification.MinimumContingencyFuel
                            .In(flightSpec.Aircraft.Type.WeightUnit, -1).ToString();
                    }
                }
            }

            if (flightSpec.SIDSTARCalculationOptions != null)
            {
                retval.UseLSS = flightSpec.SIDSTARCalculationOptions.UseLongestSIDSTAR;
                retval.UseFSS = flightSpec.SIDSTARCalculationOptions.FullSIDSTARCalculation;
                if (flightSpec.SIDSTARCalculationOptions.DefaultSIDDistance != null)
                {
                    // The SID and STAR default distances are written in nautical miles.
                    retval.DefaultSIDDistance = flightSpec.SIDSTARCalculationOptions.DefaultSIDDistance
                        .In<NauticalMile>().ToString();
                }

                if (flightSpec.SIDSTARCalculationOptions.DefaultSTARDistance != null)
                {
                    retval.DefaultSTARDistance = flightSpec.SIDSTARCalculationOptions.DefaultSTARDistance
                        .In<NauticalMile>().ToString();
                }
            }

            if (flightSpec.FlightLevelOptimizationSpecification != null)
            {
                if (flightSpec.FlightLevelOptimizationSpecification.AlternativeProfile != null)
                {
                    retval.AlternativeCruiseProfileId = flightSpec.FlightLevelOptimizationSpecification
                        .AlternativeProfile.Id.ToString();
                }

                if (flightSpec.FlightLevelOptimizationSpecification.SecondAlternativeProfile != null)
                {
                    retval.SecondAlternativeCruiseProfileId = flightSpec.FlightLevelOptimizationSpecification
                        .SecondAlternativeProfile.Id.ToString();
                }

                if (flightSpec.FlightLevelOptimizationSpecification.LoweredWeight != null)
                {
                    // The lowered weight is converted to pounds and cast to int before formatting,
                    // so no fractional part is written.
                    retval.FLOMLoweredWeight = ((int)flightSpec.FlightLevelOptimizationSpecification.LoweredWeight
                        .In<Pound>()).ToString();
                }
            }

            // The cargo, fuel, pax and crew distributions are all written in pounds.
            IMassUnit unit = new Pound();

            var structure = aircraftState.Structure as EStructure;
            this.writeCargoWeightDistribution(retval, structure.CargoCompartmentList as ECargoCompartmentList, unit);
            this.writeFuelWeightDistribution(retval, structure.FuelTankList as EFuelTankList, unit);
            this.writePaxWeightDistribution(retval, structure.PaxCompartmentList as EPaxCompartmentList, unit);
            this.writeCrewWeightDistribution(retval, structure.CrewCompartmentList, unit);

            // Each pax compartment adds one segment ended by ';', in list order. An adult load
            // gives "{n}A", and a standard load gives male, female, child and infant counts.
            // Example: 10 male, 8 female, 2 child and 1 infant give "10M,8F,2C,1I;". A load of
            // another type adds only ";".
            string paxTypeString = "";

            foreach (EPaxCompartment comp in (EStructuralItemList<EPaxCompartment>)aircraftStructure
                         .PaxCompartmentList)
            {
                if (comp.PaxLoad is EAdultPaxLoad)
                {
                    paxTypeString += $"{((EAdultPaxLoad)comp.PaxLoad).AdultPax}A";
                }
                else if (comp.PaxLoad is EStandardPaxLoad)
                {
                    var paxload = (EStandardPaxLoad)comp.PaxLoad;
                    paxTypeString += $"{paxload.MalePax}M,";
                    paxTypeString += $"{paxload.FemalePax}F,";
                    paxTypeString += $"{paxload.ChildPax}C,";
                    paxTypeString += $"{paxload.InfantPax}I";
                }

                // The custom weight is appended in whole pounds with a "U" suffix, but only when
                // it is greater than the mass returned by ASMass.Create().
                if (comp.CustomWeight != null && comp.CustomWeight > ASMass.Create())
                {
                    paxTypeString += $",{comp.CustomWeight.In<Pound>(0)}U";
                }

                paxTypeString += ";";
            }

            retval.PaxTypeString = paxTypeString;

            if (flightSpec.DestinationApproachFuel != null)
            {
                // The en-GB culture fixes '.' as the decimal separator, whatever the thread
                // culture. The approach and minimum alternate fuels are written in pounds with two
                // decimals.
                var culture = CultureInfo.CreateSpecificCulture("en-GB");
                retval.DestApproachFuel = flightSpec.DestinationApproachFuel.In<Pound>(2)
                    .ToString(culture);
            }

            if (flightSpec.AlternateApproachFuel != null)
            {
                var culture = CultureInfo.CreateSpecificCulture("en-GB");
                retval.AltApproachFuel = flightSpec.AlternateApproachFuel.In<Pound>(2)
                    .ToString(culture);
            }

            if (flightSpec.MininimumAlternateFuel != null)
            {
                var culture = CultureInfo.CreateSpecificCulture("en-GB");
                retval.MinAltFuel =
                    flightSpec.MininimumAlternateFuel.In<Pound>(2).ToString(culture);
            }

            if (flightSpec.TaxiSpecification != null)
            {
                var culture = CultureInfo.CreateSpecificCulture("en-GB");
                // Taxi-in and taxi-out fuel are in pounds, rounded to whole numbers.
                retval.TaxiInFuel = flightSpec.TaxiSpecification.FuelIn.In<Pound>(0)
                    .ToString(culture);
                retval.TaxiOutFuel = flightSpec.TaxiSpecification.FuelOut.In<Pound>(0)
                    .ToString(culture);
                // The taxi-in minutes are turned into a TimeSpan and formatted as hours and
                // minutes. For example, 75 gives "1:15". The h specifier shows only the hours
                // within a day, so 1500 minutes gives "1:00". Taxi-out time is written as its raw
                // value instead.
                retval.TaxiInTime = (new TimeSpan(0, flightSpec.TaxiSpecification.TimeIn, 0))
                    .ToString(@"h\:mm");
                retval.TaxiOutTime = flightSpec.TaxiSpecification.TimeOut.ToString();
            }
        }
    }
}
