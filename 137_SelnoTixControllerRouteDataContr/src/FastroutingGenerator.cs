/*
 * Produces at most one flight route by running the FastRouting engine in-process and turning its
 * comma-separated result into an EFlightRoute. GenerateRoutes reads airports, level and time from
 * the parent controller and passes them to GenerateRoute. GenerateRoute goes through
 * GetRouteFromFastrouting, which deletes the old output file, builds an ini file, optionally loads
 * PACOTS tracks and runs the engine; the base class then reads the result back. The six result
 * fields are checked and the route text is rewritten for STAY items. The base conversion then
 * builds the route, and a SID, STAR and approach are attached from the navigation database. EROPS
 * alternates are read from a per-flight file in the temp communications folder and go to the
 * engine as a comma-joined list.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.OceanicTrackParser.Entities;
using SelnoTix.Domain.OceanicTrackParser.Parsers;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.Length;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using CErrorController;
using FastRouting;
using Newtonsoft.Json;
using Path = System.IO.Path;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Route factory registered with the P route type flag. Unlike a search over stored routes, it
    /// asks the FastRouting engine for one route per request.
    /// </summary>
    public class FastroutingGenerator : GeneratorRouteFactory
    {
        public FastroutingGenerator(CRouteDataController parent)
            : base(parent, RouteTypeFlags.P)
        {
            FactoryDescription = "Fast Routing";
        }

        /// <summary>
        /// The routeTypeFlags argument is not used, so each call adds zero or one route.
        /// OnRoutesUpdated is raised only after success. A failure anywhere, including in the
        /// engine, goes to OnRouteGenerationException instead, and no update event follows.
        /// </summary>
        public override void GenerateRoutes(RouteTypeFlags routeTypeFlags)
        {
            IsRouteGenerationInProgress = true;
            try
            {
                // The `as` casts give null when the parent's objects are of another type.
                // GenerateRoute then fails on departureAirport.Identifier, and that failure
                // reaches the catch below.
                EFlightRoute route = GenerateRoute(Parent.FlightSpecification as EFlightSpecification, Parent.DepartureAirport as EAirport, Parent.DestinationAirport as EAirport, Parent.Flightlevel, Parent.DepartureTime);
                if (route != null)
                {
                    Routes.Add(route);
                    route.RouteSource = RouteSource;
                }

                // Cleared before OnRoutesUpdated so that listeners see generation as finished. The
                // finally block clears it again on the failure path.
                IsRouteGenerationInProgress = false;
                Parent.OnRoutesUpdated(this);
            }
            catch (Exception ex)
            {
                Parent.OnRouteGenerationException(this, ex);
            }
            finally
            {
                IsRouteGenerationInProgress = false;
            }
        }

        /// <summary>
        /// Ignores the flight specification: the FastRouting helper's default output directory is
        /// always used.
        /// </summary>
        protected override ASDirectory GetOutputDataDir(EFlightSpecification flightSpec)
        {
            return FastRoutingHelper.Instance()
                .GetDefaultOutputDataDir();
        }

        /// <summary>
        /// Runs the engine and parses its single result line of six comma-separated fields: ATC
        /// route, flight level, SID, STAR, total distance and a target-level-reached flag. It
        /// returns null when the engine gives nothing, when the target level was not reached, when
        /// the route or distance is empty or zero, or when conversion yields no route. orgRoute is
        /// passed to the engine as a route to start from when editing an existing one.
        /// </summary>
        private EFlightRoute GenerateRoute(EFlightSpecification flightSpec, EAirport departureAirport, EAirport destinationAirport, int flightlevel, DateTime departureTime, String orgRoute = null)
        {
            string fastroutingRouteResult = GetRouteFromFastrouting(flightSpec, departureAirport.Identifier, destinationAirport.Identifier,
                                                                    flightlevel, departureTime, orgRoute);
            if (!string.IsNullOrEmpty(fastroutingRouteResult))
            {
                clsStoredRoute flightroute = new clsStoredRoute() { Adep = departureAirport.Identifier, Dest = destinationAirport.Identifier, CompanyRoute = false };
                // A non-empty result that has no comma at all is treated as malformed and raised
                // as an exception rather than returned as null.
                if (string.IsNullOrEmpty(fastroutingRouteResult) || fastroutingRouteResult.IndexOf(',') < 0)
                {
                    throw new ASInvalidFastRoutingRouteException("Invalid result file from FastRouting");
                }

                var tokens = fastroutingRouteResult.Split(',');
                // Exactly six fields are required. A comma inside any field would raise the count
                // and reject the whole result.
                if (tokens.Length != 6)
                {
                    throw new ASInvalidFastRoutingRouteException("Invalid result file from FastRouting");
                }

                string atcRoute = tokens[0];
                string flightLevelResult = tokens[1];
                string sidResult = tokens[2];
                string starResult = tokens[3];
                string totalDistanceResult = tokens[4];
                string targetLevelReached = tokens[5];
                // The fields keep the space that follows each comma. The flag must therefore be "
                // TRUE" in any letter case, e.g. "...,1234, True" passes, while "...,1234,TRUE"
                // without a space does not and gives null.
                if (!string.IsNullOrEmpty(targetLevelReached) && targetLevelReached.ToUpper().Equals(" TRUE"))
                {
                    // Refreshes the EROPS alternates only when the requested airports are the
                    // flight specification's own pair (compared with ==). Routes for other
                    // airports leave the specification's list alone.
                    if (departureAirport == flightSpec.DepartureAirport && destinationAirport == flightSpec.DestinationAirport)
                    {
                        List<IAirport> exOPSAlts = GetExOPSAltList(flightSpec);
                        // IsExOPSFlight follows whether any alternate was found. When none were,
                        // the previous list stays on the specification even though the flag
                        // becomes false.
                        flightSpec.IsExOPSFlight = exOPSAlts.Any();
                        if (flightSpec.IsExOPSFlight)
                        {
                            flightSpec.ExOPSAirportList = exOPSAlts;
                        }
                    }

                    // The zero check also relies on the leading space. " 0" means the engine found
                    // no distance, while "0" without a space passes through.
                    if (string.IsNullOrEmpty(atcRoute) || string.IsNullOrEmpty(totalDistanceResult) || totalDistanceResult.Equals(" 0"))
                    {
                        return null;
                    }

                    int flightLevelResultInt;
                    // int.TryParse accepts surrounding whitespace, so " 350" parses to 350. A
                    // non-numeric level stops processing with an exception carrying the full
                    // result line.
                    if (!int.TryParse(flightLevelResult, out flightLevelResultInt))
                    {
                        throw new Exception(string.Format("Unreognizable fastrouting string! String was: {0}, tried to extract flightlevel as: {1}", fastroutingRouteResult, flightLevelResult));
                    }

                    // The stored level is the trimmed text, e.g. "350", and the parsed integer
                    // goes separately to the conversion below.
                    flightroute.FL = flightLevelResult.Trim();
                    // STAY items are rewritten into the form with a "/0000" suffix before the
                    // route text is stored.
                    flightroute.Route = HandleStay(atcRoute);
                    flightroute.PPSName = flightSpec.User.CurrentAccount.Name;
                    bool shouldUseParallelSuffix = true;
                    // The single stored route is wrapped in a list because the base conversion
                    // works on collections. Only its first result is used.
                    ObservableCollection<EFlightRoute> fastroutingRoutes = ConvertRoutes(new List<clsStoredRoute>() { flightroute }, departureAirport, destinationAirport, flightLevelResultInt, shouldUseParallelSuffix, true);
                    if (fastroutingRoutes == null || !fastroutingRoutes.Any())
                    {
                        return null;
                    }

                    EFlightRoute route = fastroutingRoutes.First();
                    route.RouteSource = GetRouteSource();
                    if (!string.IsNullOrWhiteSpace(sidResult))
                    {
                        // The route's existing SidSource is passed back in, so only the procedure
                        // changes. The same applies to the STAR below.
                        route.SetSID(GetSID(flightSpec, sidResult.Trim()), route.SidSource);
                    }

                    if (!string.IsNullOrWhiteSpace(starResult))
                    {
                        route.SetSTAR(GetSTAR(flightSpec, starResult.Trim()), route.StarSource);
                    }

                    // No approach identifier is given, so an approach is searched for that starts
                    // where the STAR (or, without one, the flight route) ends.
                    route.Approach = GetApproach(flightSpec, route.STAR, "", true);
                    return route;
                }
            }

            return null;
        }

        /// <summary>
        /// Looks the SID up for the specification's departure airport at the parent's departure
        /// time. The runway filter is an empty identifier when no departure runway is chosen.
        /// Returns null when there is no specification or parent.
        /// </summary>
        private ISidStarWrapper GetSID(EFlightSpecification flightSpec, string sidId)
        {
            if (flightSpec == null || Parent == null) return null;
            string runwayIdentifier = string.Empty;
            if (Parent.DepartureRunway != null)
            {
                runwayIdentifier = Parent.DepartureRunway.Identifier;
            }

            ISidStarWrapper sid = FlightRouteExtensionMethods.GetSID(flightSpec.DepartureAirport, Parent.DepartureTime, flightSpec.FlightRoute, sidId, runwayIdentifier);
            return sid;
        }

        private ISidStarWrapper GetSTAR(EFlightSpecification flightSpec, string starId)
        {
            if (flightSpec == null || Parent == null) return null;
            string runwayIdentifier = string.Empty;
            if (Parent.DestinationRunway != null)
            {
                runwayIdentifier = Parent.DestinationRunway.Identifier;
            }

            // Falls back to the departure time when no arrival estimate is set
            // (DateTime.MinValue), so the STAR lookup always has a usable date.
            DateTime dateTime = flightSpec.EstimatedArrivalTime == DateTime.MinValue ? flightSpec.DepartureTime : flightSpec.EstimatedArrivalTime;
            ISidStarWrapper star = FlightRouteExtensionMethods.GetSTAR(flightSpec.DestinationAirport, dateTime, flightSpec.FlightRoute, starId, runwayIdentifier);
            return star;
        }

        /// <summary>
        /// Works in two modes. With an empty approachId, all approaches at the destination are
        /// narrowed to those with parts starting at the last route point. With an identifier,
        /// approaches are matched only by that identifier. Both modes hand the candidates to
        /// GetSingleApproach for runway filtering and ranking.
        /// </summary>
        private ISidStarWrapper GetApproach(EFlightSpecification flightSpec, ISidStarWrapper star, string approachId, bool shouldUseLongest)
        {
            string destinationIcao = flightSpec.DestinationAirport.Identifier;
            NavigationManager navigationDataManager = NavigationDataManagerAccessor.Instance(flightSpec.DepartureTime);
            ISidStarWrapper returnApproach;
            IEnumerable<ESIDSTAR> approachList;
            if (string.IsNullOrEmpty(approachId))
            {
                returnApproach = null;
                approachList = navigationDataManager.Repository.GetApproachListForAirport(destinationIcao);
                string lastRoutePointId=null;
                if (star == null)
                {
                    // With neither a STAR nor a current flight route there is no point to connect
                    // from, so no approach is chosen.
                    if (flightSpec.FlightRoute == null)
                    {
                        return returnApproach;
                    }

                    lastRoutePointId = flightSpec.FlightRoute.LastPointId;
                }
                else
                {
                    // A STAR with an empty path gives an empty identifier. Only approaches with
                    // parts starting at an empty identifier would then remain.
                    lastRoutePointId = star.Path == null ||!star.Path.Any() ? string.Empty : star.Path.LastPoint().Identifier;
                }

                approachList = approachList.Where(a => a.HasPartsStartingAt(lastRoutePointId));
                if (approachList != null && approachList.Any())
                {
                    return GetSingleApproach(approachList, lastRoutePointId, Parent.DestinationRunway, flightSpec.SIDSTARCalculationOptions);
                }

                return returnApproach;
            }

            // Here no start-point filter is applied before ranking. The last point is still needed
            // because GetSingleApproach keeps only paths that contain it.
            var filteredAndOrderedApproaches = navigationDataManager.Repository.GetApproachListForAirport(destinationIcao).Where(s => s.Identifier == approachId);
            string lastRoutePointIdOfSTAR = null;
            if (star == null)
            {
                if (flightSpec.FlightRoute != null)
                    lastRoutePointIdOfSTAR = flightSpec.FlightRoute.LastPointId;
            }
            else if (star.Path != null && star.Path.Any())
            {
                lastRoutePointIdOfSTAR = star.Path.LastPoint().Identifier;
            }

            return GetSingleApproach(filteredAndOrderedApproaches, lastRoutePointIdOfSTAR, Parent.DestinationRunway, flightSpec.SIDSTARCalculationOptions);
        }

        /// <summary>
        /// Collects every approach and runway pair whose complete paths contain lastRoutePointId,
        /// wrapping each with that point. Any runway qualifies when no destination runway is set.
        /// Candidates are ordered by approach category, then by distance: shortest first when
        /// UseShortestSIDSTAR is set, otherwise longest first. For example, two same-category paths
        /// of 10 and 25 give 10 or 25. An empty candidate set gives null.
        /// </summary>
        private ISidStarWrapper GetSingleApproach(IEnumerable<ESIDSTAR> approachList, string lastRoutePointId, ERunway destinationRunway, IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            if (approachList == null) return null;
            List<ISidStarWrapper> approachPaths = new List<ISidStarWrapper>();
            foreach (var eAppr in approachList)
            {
                foreach (var runway in eAppr.RunwayConnections)
                {
                    if (destinationRunway == null || runway.Identifier == destinationRunway.Identifier)
                    {
                        var compPaths = eAppr.GetCompletePaths(runway);
                        if (compPaths.Any(p => p.Points.Any(point => point.Identifier == lastRoutePointId)))
                        {
                            // The point object is taken from the first path that contains the
                            // identifier. This is the point at which the wrapper joins the route.
                            var lastRoutePoint = compPaths.FirstOrDefault(p => p.Points.Any(point => point.Identifier == lastRoutePointId)).Points.FirstOrDefault(p => p.Identifier == lastRoutePointId);
                            approachPaths.Add(new SidStarWrapper(eAppr, runway, lastRoutePoint));
                        }
                    }
                }
            }

            if (sidStarCalculationSpecification != null)
            {
                if (sidStarCalculationSpecification.UseShortestSIDSTAR)
                {
                    return approachPaths.OrderBy(a => a.ApproachCategory)
                        .ThenBy(a => a.Distance)
                        .FirstOrDefault();
                }
            }

            return approachPaths.OrderBy(a => a.ApproachCategory)
                .ThenByDescending(a => a.Distance)
                .FirstOrDefault();
        }

        /// <summary>
        /// Rewrites single-digit STAY items into the "/0000" form. The first pass also drops a
        /// following DCT, e.g. "AAA STAY1 DCT BBB" becomes "AAA STAY1/0000 BBB". The second pass
        /// handles STAY without DCT, e.g. "STAY2 BBB" becomes "STAY2/0000 BBB". Items already
        /// rewritten are followed by "/", not whitespace, so the second pass skips them.
        /// </summary>
        private string HandleStay(string atcRoute)
        {
            var finalRoute = atcRoute;
            if (Regex.Match(finalRoute, @"(STAY)(\d)\sDCT\s").Success)
            {
                finalRoute = Regex.Replace(finalRoute, @"(?<stay>STAY)(?<number>\d)\sDCT\s", "${stay}${number}/0000 ");
            }

            if (Regex.Match(finalRoute, @"(STAY)(\d)\s").Success)
            {
                finalRoute = Regex.Replace(finalRoute, @"(?<stay>STAY)(?<number>\d)\s", "${stay}${number}/0000 ");
            }

            return finalRoute;
        }

        /// <summary>
        /// Starts from the alternates already on the specification. These are replaced only when
        /// the per-flight EROPSAlt.txt exists and names at least one airport known to the airport
        /// manager. Otherwise the existing list, or an empty one, comes back.
        /// </summary>
        private List<IAirport> GetExOPSAltList(EFlightSpecification flightSpec)
        {
            List<IAirport> exOPSAltAirports = new List<IAirport>();
            if (flightSpec.ExOPSAirportList != null)
            {
                exOPSAltAirports = flightSpec.ExOPSAirportList;
            }

            ASDirectory eropsAltDir = GetEROPSAltsCommunicationDir(flightSpec);
            if (!eropsAltDir.Exists) return exOPSAltAirports;

            ASFileName eropsAltFile = new ASFileName(Path.Combine(eropsAltDir.Path, "EROPSAlt.txt"));
            if (!eropsAltFile.Exists) return exOPSAltAirports;

            List<IAirport> eropsAirportList = GetEROPSAirportListFromEROPSAltTxt(eropsAltFile);
            if (eropsAirportList == null || eropsAirportList.Count == 0)
            {
                return exOPSAltAirports;
            }

            exOPSAltAirports = eropsAirportList;
            return exOPSAltAirports;
        }

        private ASDirectory GetEROPSAltsCommunicationDir(EFlightSpecification flightSpec)
        {
            // The directory is unique per flight: TempCommunicationsFolder / "EROPSAlts
            // Communication" / the specification's UniqueId.
            return new ASDirectory(new ASDirectory(EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder, "EROPSAlts Communication"), flightSpec.UniqueId.ToString());
        }

        /// <summary>
        /// Reads the whole file as comma-separated ICAO codes and splits it with no trimming. Codes
        /// the airport manager cannot resolve are dropped. The lookup uses the parent's
        /// specification for time and user.
        /// </summary>
        private List<IAirport> GetEROPSAirportListFromEROPSAltTxt(ASFileName eropsAltTxtFileName)
        {
            List<IAirport> eropsAirportList = new List<IAirport>();
            if (!eropsAltTxtFileName.Exists) return eropsAirportList;

            string eropsText = File.ReadAllText(eropsAltTxtFileName.Name);
            if (string.IsNullOrEmpty(eropsText))
            {
                return eropsAirportList;
            }

            AirportManager airportManager = AirportManager.GetInstance(Parent.FlightSpecification.DepartureTime, Parent.FlightSpecification.User);
            string[] airportIcaoes = eropsText.Split(",".ToCharArray());
            foreach (string icao in airportIcaoes)
            {
                IAirport airport = airportManager.GetAirportByICAO(icao);
                if (airport != null)
                {
                    eropsAirportList.Add(airport);
                }
            }

            return eropsAirportList;
        }

        /// <summary>
        /// Runs the engine for one request and returns the text read from its output file. An empty
        /// string means no output. Any failure is wrapped in an ApplicationException that keeps the
        /// cause as its inner exception.
        /// </summary>
        private string GetRouteFromFastrouting(EFlightSpecification flightSpec, string departureAirport, string destinationAirport, int flightlevel, DateTime departureTime, string orgRoute = null)
        {
            string atc_out = "";
            string msg = "";
            try
            {
                if (!OutputDir.Exists)
                {
                    throw new ApplicationException(string.Format("The output directory: {0} doesn't exist.", OutputDir.Path));
                }

                // Deleting the previous output first means that a result read after the run can
                // only come from this run. A leftover file from an earlier flight is never parsed.
                if (File.Exists(Path.Combine(OutputDir.Path, OutputFileName)))
                {
                    //Only FastRouting should be allowed to create atcout.  
                    File.Delete(Path.Combine(OutputDir.Path, OutputFileName));
                }

                IEAircraft aircraft = flightSpec.Aircraft;
                PDPPoint pdpPoint = GetDecisionPoint(flightSpec);
                // PDP planning and reclearance flights both go through the engine's PDP mode. The
                // decision point comes from GetDecisionPoint, and the alternates are sent as a
                // comma-joined string.
                StartFastrouting(flightSpec.User, flightSpec.UniqueId, departureAirport, destinationAirport, flightlevel,
                        departureTime, aircraft as EAircraft, OutputDir,
                        flightSpec.IsExOPSFlight , GetEROPSAirportList(flightSpec), flightSpec.IsPDPPlanningFlight || flightSpec.IsReclearenceFlight, pdpPoint, flightSpec.FlightRules, orgRoute);
                atc_out = GetATCOUTResult(OutputDir);
            }
            catch (Exception exc)
            {
                throw new ApplicationException(msg, exc);
            }

            return atc_out;
        }

        /// <summary>
        /// Gives the decision point for the engine's PDP mode. PDP planning flights use the
        /// specification's stored point. Reclearance flights with a selected point get a new
        /// PDPPoint built around a navigation-database waypoint. Any other flight gives null.
        /// </summary>
        private PDPPoint GetDecisionPoint(EFlightSpecification flightSpec)
        {
            if (flightSpec == null) return null;

            if (flightSpec.IsPDPPlanningFlight)
            {
                return flightSpec.PDPPoint;
            }

            if (flightSpec.IsReclearenceFlight)
            {
                if (flightSpec.ReclearanceInFlightSelectedDecisionPoint != null)
                {
                    IERoutePoint reclearencePoint = flightSpec.ReclearanceInFlightSelectedDecisionPoint;
                    NavigationManager navDataManager = NavigationDataManagerAccessor.Instance(flightSpec.DepartureTime);
                    // Several waypoints can share an identifier, so the one nearest the selected
                    // point's coordinate is chosen. When none match, the PDPPoint has a null
                    // Point.
                    IPoint waypoint = navDataManager.Repository
                        .GetAllWaypointsByIdentifier(reclearencePoint.PointId)
                        .OrderBy(w => w.Position.CalcDistanceTo(reclearencePoint.Position.Coordinate))
                        .FirstOrDefault();

                    return new PDPPoint { Point = waypoint };
                }
            }

            return null;
        }

        /// <summary>
        /// Joins the alternate identifiers with commas and no spaces, e.g. two airports give
        /// "AAAA,BBBB". The result is an empty string when there are none.
        /// </summary>
        private string GetEROPSAirportList(EFlightSpecification flightSpec)
        {
            string eropsAirportList = "";
            if (flightSpec != null && flightSpec.ExOPSAirportList != null && flightSpec.ExOPSAirportList.Count > 0)
            {
                StringBuilder eropsAirports = new StringBuilder();
                foreach (IAirport airport in flightSpec.ExOPSAirportList)
                {
                    if (eropsAirports.Length == 0)
                    {
                        eropsAirports.Append(airport.Identifier);
                    }
                    else
                    {
                        eropsAirports.AppendFormat(",{0}", airport.Identifier);
                    }
                }

                eropsAirportList = eropsAirports.ToString();
            }

            return eropsAirportList;
        }

        /// <summary>
        /// Builds the engine's ini file from the arguments and runs the engine through frmMain.Main
        /// with that file's path. The engine writes the output file that GetRouteFromFastrouting
        /// reads afterwards. An output-directory failure is wrapped with an empty message, and
        /// failures after that check are wrapped with "Unable to run Fastrouting".
        /// </summary>
        public void StartFastrouting(IUser user, Guid uniqueId, string departureAirport, string destinationAirport, int flightlevel, DateTime departureTime, EAircraft aircraft,
            ASDirectory outputDir,
            bool IsExOPSFlight , string eropsAirportList, bool IsPDPFlight, PDPPoint PDPPoint, IEFlightRules flightRules, String orgRoute = null)
        {
            string msg = "";
            try
            {
                if (!outputDir.Exists)
                {
                    throw new ApplicationException(string.Format("The output directory: {0} doesn't exist.", outputDir.Path));
                }

                msg = "Unable to run Fastrouting";
                frmMain fr = new frmMain();
                string iniFileText = FastRoutingHelper.Instance().GenerateFastRoutingIniFile(FastRoutingHelper.FastroutingStartupMode.Normal, user, uniqueId, departureAirport,
                    destinationAirport, flightlevel, departureTime, aircraft, outputDir,
                    IsExOPSFlight , eropsAirportList, orgRoute, "", IsPDPFlight, PDPPoint, flightRules);

                // The PACOTS decision uses the parent's airports, not the identifiers passed in.
                // Either position may be null when the parent lacks it.
                if (fr.ShouldUsePacots(GetDepartureAirportPosition(), GetDestinationAirportPosition()))
                {
                    IEnumerable<PacotsTrack> pacotsTracks = GetPacotsData(departureTime);
                    // Missing tracks are reported as an error, but the run continues with the
                    // empty collection set on the engine.
                    if ((pacotsTracks == null) || (!pacotsTracks.Any()))
                    {
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "No PACOTS Tracks available, possible due to an error parsing the tracks.", uniqueId);
                    }

                    fr.SetPacotsData(pacotsTracks);
                }

                fr.Main(FastRoutingHelper.FastRoutingIniPath(iniFileText)); //Starts the actual fastrouting and outputs an atcout-file.
            }
            catch (Exception exc)
            {
                throw new ApplicationException(msg, exc);
            }
        }

        /// <summary>
        /// Returns null when the parent, its departure airport or that airport's position is
        /// missing. Otherwise it copies the latitude and longitude into the legacy position type
        /// the engine expects.
        /// </summary>
        private clsPosition GetDepartureAirportPosition()
        {
            if (Parent == null || Parent.DepartureAirport == null || Parent.DepartureAirport.Position == null)
            {
                return null;
            }

            return new clsPosition(Parent.DepartureAirport.Position.Latitude, Parent.DepartureAirport.Position.Longitude);
        }

        /// <summary>
        /// Same as the departure lookup, for the destination airport.
        /// </summary>
        private clsPosition GetDestinationAirportPosition()
        {
            if (Parent == null || Parent.DestinationAirport == null || Parent.DestinationAirport.Position == null)
            {
                return null;
            }

            return new clsPosition(Parent.DestinationAirport.Position.Latitude, Parent.DestinationAirport.Position.Longitude);
        }

        /// <summary>
        /// Reads PACOTS.PPS from the weather data folder, parses it for the departure time and
        /// fills in point details. The fill-in time is logged in seconds at debug level. Any
        /// exception is only logged, and whatever was collected is returned: an empty list if
        /// reading or parsing failed, or the parsed tracks if a later step failed.
        /// </summary>
        private IEnumerable<PacotsTrack> GetPacotsData(DateTime departureTime)
        {
            List<PacotsTrack> tracks = new List<PacotsTrack>();
            try
            {
                string message = File.ReadAllText(Path.Combine(EApplication.GenericInstance.ApplicationSettings.WXDataPath.Path, "PACOTS.PPS"));
                PacotsParser ptParser = new PacotsParser(departureTime);
                tracks = ptParser.ParsePacotsTracks(message).ToList();
                DateTime start = DateTime.UtcNow;
                ptParser.UpdatePointInfo(tracks);
                TimeSpan timeToUpdateTracksScen1 = DateTime.UtcNow - start;
                ASLogManager.Instance.GetLogger(typeof(FastroutingGenerator)).DebugFormat("Time spent updating points in Pacots Tracks: {0}", timeToUpdateTracksScen1.TotalSeconds);

                // Invalid tracks do not stop the run. They are listed by identifier and validation
                // text in one warning addressed to the parent's flight.
                if (tracks.Any(t => t != null && !t.IsValid))
                {
                    string message1 = "The following validation errors were encountered while reading the Pacots Track message:" +
                        Environment.NewLine + String.Join(Environment.NewLine,
                            tracks.Where(t => t.IsValid == false)
                                .Select(t => t.Identifier.Name + " " + t.ValidationText)
                                .ToList());
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, message1, Parent.FlightSpecification.UniqueId);
                }
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(FastroutingGenerator)).Debug("An error occurred during load of PACOTS tracks: " + ex);
            }

            return tracks;
        }

        /// <summary>
        /// Runs the engine again with the route's airports and level, passing its ATC route as the
        /// starting route. PDP routes pass their original ATC route instead of the current one. The
        /// departure time comes from the parent, and the result may be null as in GenerateRoute.
        /// </summary>
        public EFlightRoute EditRouteInFastRouting(EFlightSpecification flightSpec, EFlightRoute route)
        {
            string atcRoute = route.ATCRoute;
            if (route is EPDPRoute)
            {
                atcRoute = (route as EPDPRoute).GetOriginalATCRoute();
            }

            return GenerateRoute(flightSpec, ((EAirportRoutePart)route.DepartureAirport).Airport as EAirport, ((EAirportRoutePart)route.DestinationAirport).Airport as EAirport, route.FlightLevel,
                Parent.DepartureTime, atcRoute);
        }

        public override bool UsesBackgroundGeneration
        {
            get { return false; }
        }

        protected ERouteSource GetRouteSource()
        {
            return RouteSource;
        }

        /// <summary>
        /// Static, so every instance and every route it makes report the same FastRouting source.
        /// GenerateRoutes and GetRouteSource both read it.
        /// </summary>
        public static ERouteSource RouteSource
        {
            get { return ERouteSource.FastroutingRouteSource; }
        }
    }
}
