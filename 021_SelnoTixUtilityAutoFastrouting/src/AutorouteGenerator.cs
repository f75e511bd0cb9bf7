/*
 * Wraps a route-search engine: it turns a routing request into the engine's start data, runs
 * searches on it and converts the results back into the model's route types. The constructor
 * creates the nav-data helper first, converts airports, via/not-via points, user waypoints,
 * excluded SIDs/STARs and PACOTS tracks into one clsAutorouteStartData, and gives it to a
 * WebAutoRouteGenerator whose progress and route-found events are re-raised here. After
 * construction, callers may add start-route items and then call AutoRoute, which writes the
 * from/to items, flight level and limits into that same start data before running the engine.
 * GetShortestRoute and GetRouteGenerationResult then convert engine output through
 * AutorouteConverter. Points that can't be found in nav data are rebuilt from the coordinates and
 * identifiers supplied with the request.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDatabase.Interfaces;

using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDataManager;

using SelnoTix.Utility.ASErrorHandling;

using SelnoTix.Utility.AutoFastrouting.Model;
using SelnoTix.Utility.AutoFastrouting.Model.Interface;

using WebAutorouteGenerator;
using SelnoTix.Domain.ASNAV.Entity;
// The engine's start and end items and SID/STAR exclusions (the model's own take the request's values).
using AutorouteStartItem = SelnoTix.Legacy.AutorouteClasses.AutorouteStartItem;
using AutorouteEndItem = SelnoTix.Legacy.AutorouteClasses.AutorouteEndItem;
using AutorouteProcedureIdentifier = SelnoTix.Legacy.AutorouteClasses.AutorouteProcedureIdentifier;


namespace SelnoTix.Utility.AutoFastrouting
{
    /// <summary>
    /// Holds one configured routing session: the start data built in the constructor stays attached
    /// to the engine for the object's life, and each AutoRoute call writes its per-run fields into
    /// that same object, so settings changed between runs, such as PACOTS tracks or the debug flag,
    /// carry into later runs.
    /// </summary>
    public class AutorouteGenerator
    {
        /// <summary>
        /// Signature of Autoroute_Action; receives the progress text raised by the engine, passed
        /// through unchanged.
        /// </summary>
        public delegate void AutoFastroutingActionHandler(string action);

        /// <summary>
        /// Signature of Autoroute_RouteFound; receives each route in the engine's clsRoute form,
        /// not converted to AutorouteRoute.
        /// </summary>
        public delegate void AutoFastroutingRouteFoundHandler(clsRoute route);

        /// <summary>
        /// The engine instance, created once in the constructor with the converted start data;
        /// every search, start-route item and debug setting goes through it.
        /// </summary>
        private WebAutoRouteGenerator AutorouteGeneratorHandler { get; }

        /// <summary>
        /// Both events are re-raised from the engine's own events by the two private handlers, so
        /// subscribers get the same values in the order the engine raises them.
        /// </summary>
        public event AutoFastroutingActionHandler Autoroute_Action;
        public event AutoFastroutingRouteFoundHandler Autoroute_RouteFound;

        /// <summary>
        /// Throws when the connection string is null or empty, before any database access. ViaList
        /// and NotViaList must be non-null, because their Count is read for logging before any
        /// conversion.
        /// </summary>
        public AutorouteGenerator(IAutoFastroutingInput autoFastroutingInput)
        {            
            if (string.IsNullOrEmpty(autoFastroutingInput.NavDataConnectionString))
            {
                throw new Exception("The NavData connection string is missing");
            }

            // Used only to look up the departure and destination airports during conversion; all
            // other point lookups go through AutorouteNAVDataHelperInstance.
            NavigationDataHelper navDataHelper = NavigationDataHelper.Instance(autoFastroutingInput.NavDataConnectionString);

            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator));

            logger.DebugFormat("Number of via points: {0}", autoFastroutingInput.ViaList.Count);
            logger.DebugFormat("Number of notvia points: {0}", autoFastroutingInput.NotViaList.Count);

            // Must exist before ConvertAutoFastroutingInput runs, because that conversion resolves
            // FromPointId, via/not-via points and PACOTS track points through this helper;
            // creating it later would leave those lookups on a null property.
            AutorouteNAVDataHelperInstance = new AutorouteNAVDataHelper(autoFastroutingInput.NavDataConnectionString);

            clsAutorouteStartData autorouteStartData = ConvertAutoFastroutingInput(autoFastroutingInput, navDataHelper);
            // The helper keeps a reference to the same start-data object that the engine receives
            // below, so both see later changes.
            AutorouteNAVDataHelperInstance.AutorouteStartData = autorouteStartData;

            // User waypoints are registered with the helper's nav data under the account
            // identifier, separately from the UDWPList copy held in the start data.
            AutorouteNAVDataHelperInstance.NAVDataHelperInstance.SetUserWaypoints(autoFastroutingInput.AccountIdentifier, autoFastroutingInput.UserWaypoints);

            logger.DebugFormat("Number of Pacots tracks converted to SRS: {0}", autorouteStartData.PACOTSSRSList.Count);
            // The event handlers are attached right after the engine is created, so anything it
            // raises during later calls reaches this class's events.
            AutorouteGeneratorHandler = new WebAutoRouteGenerator(autorouteStartData);
            AutorouteGeneratorHandler.Autoroute_Action += AutorouteGeneratorHandlerOnAutorouteAction;
            AutorouteGeneratorHandler.Autoroute_RouteFound += AutorouteGeneratorHandlerOnAutorouteRouteFound;
        }

        public AutorouteNAVDataHelper AutorouteNAVDataHelperInstance { get; }

        /// <summary>
        /// Passes through to the engine; with no engine, reads return an empty string and writes
        /// are ignored.
        /// </summary>
        public string DebugSegmentIdentifierMatch
        {
            get
            {
                if (AutorouteGeneratorHandler == null)
                {
                    return string.Empty;
                }
                return AutorouteGeneratorHandler.DebugSegmentIdentifierMatch;
            }

            set
            {
                if (AutorouteGeneratorHandler == null)
                {
                    return;
                }

                AutorouteGeneratorHandler.DebugSegmentIdentifierMatch = value;
            }
        }

        /// <summary>
        /// The flag is set on the start data rather than on the engine itself, so it is carried by
        /// the same object that the next AutoRoute run reads.
        /// </summary>
        public void SetDebug(bool debugValue)
        {
            if (AutorouteGeneratorHandler == null)
            {
                return;
            }



            AutorouteGeneratorHandler.AutorouteStartData.SetDebug(debugValue);
        }

        /// <summary>
        /// A user-defined point is wrapped as a user waypoint built from its own id, coordinates,
        /// FIR, identifier and name; any other point is passed only by PointId for the engine to
        /// resolve. The single flightlevel fills both level arguments.
        /// </summary>
        public void AddStartRouteItem(Point point, int flightlevel, string airwayIdentifier, string connectionType, bool isUserDefinedPoint)
        {
            if (isUserDefinedPoint)
            {
                IUserWaypoint wp = this.GetUserDefinedPoint(point.PointId, point.PointPosition.Latitude, point.PointPosition.Longitude, point.PointFIRIdentifier, point.PointIdentifier, point.Name);

                this.AutorouteGeneratorHandler.AddStartRouteItem(wp, flightlevel, flightlevel, airwayIdentifier, connectionType, isUserDefinedPoint);
            }
            else
            {
                this.AutorouteGeneratorHandler.AddStartRouteItem(point.PointId, flightlevel, flightlevel, airwayIdentifier, connectionType);
            }
        }

        /// <summary>
        /// Passes a null end item, which ConvertAutorouteEndItem turns into a null ToItem on the
        /// start data.
        /// </summary>
        public void AutoRoute(IAutorouteStartItem fromItem, int flightlevel, AutorouteLimitSetting limitSetting, bool reloadSegments)
        {
            AutoRoute(fromItem, null, flightlevel, limitSetting, reloadSegments);
        }

        /// <summary>
        /// Clears the engine's error string first so a message from an earlier run doesn't carry
        /// over, then throws before changing anything if the start data or either airport is
        /// missing. Otherwise it writes the per-run fields into the shared start data and runs the
        /// engine on it.
        /// </summary>
        public void AutoRoute(IAutorouteStartItem fromItem, IAutorouteEndItem toItem, int flightlevel, AutorouteLimitSetting limitSetting, bool reloadSegments)
        {
            this.AutorouteGeneratorHandler.ErrorString = "";

            if (this.AutorouteGeneratorHandler.AutorouteStartData == null)
            {
                throw new Exception("AutorouteStartData is missing");
            }

            if (this.AutorouteGeneratorHandler.AutorouteStartData.ADEP == null || this.AutorouteGeneratorHandler.AutorouteStartData.DEST == null)
            {
                throw new Exception("AutorouteStartData.ADEP or AutorouteStartData.DEST is missing");
            }

            try
            {
                // A start or end item whose point can neither be found nor rebuilt converts to
                // null, and that null is stored as it is.
                this.AutorouteGeneratorHandler.AutorouteStartData.FromItem = this.ConvertAutorouteStartItem(fromItem);
                this.AutorouteGeneratorHandler.AutorouteStartData.ToItem = this.ConvertAutorouteEndItem(toItem);
                this.AutorouteGeneratorHandler.AutorouteStartData.Flightlevel = flightlevel;
                // The planning and ATC flight levels both take the same value.
                this.AutorouteGeneratorHandler.AutorouteStartData.ATCFlightlevel = flightlevel;
                this.AutorouteGeneratorHandler.AutorouteStartData.LimitSetting = limitSetting;
                this.AutorouteGeneratorHandler.AutorouteStartData.ReloadSegments = reloadSegments;
                // Set to true on every run, whatever the request says.
                this.AutorouteGeneratorHandler.AutorouteStartData.ShouldLoadAllSRSDestRoutes = true;
            }
            catch (Exception ex)
            {
                // The full exception text is kept in ErrorString before wrapping, so a caller that
                // catches the wrapper can still read the original details.
                ErrorString = ex.ToString();
                throw new Exception("Error setting AutorouteStartData properties", ex);
            }            

            try
            {
                this.AutorouteGeneratorHandler.WebAutoRoute(this.AutorouteGeneratorHandler.AutorouteStartData);
            }
            catch (Exception ex)
            {
                ErrorString = ex.ToString();
                throw new Exception("Error generating autoroute", ex);
            }

            // Reached only when the engine returns normally; ErrorString then holds whatever the
            // engine reported for this run, since the engine's string was cleared at the start.
            this.ErrorString = this.AutorouteGeneratorHandler.ErrorString;
        }

        /// <summary>
        /// Behaves exactly like the five-argument AutoRoute.
        /// </summary>
        public void AutoRouteToWaypoint(IAutorouteStartItem fromItem, IAutorouteEndItem toItem, int flightlevel, AutorouteLimitSetting limitSetting, bool reloadSegments)
        {
            AutoRoute(fromItem, toItem, flightlevel, limitSetting, reloadSegments);
        }

        /// <summary>
        /// Written only by AutoRoute: the exception text when a step throws, otherwise the engine's
        /// error string after the run. It stays null until the first run.
        /// </summary>
        public string ErrorString { get; private set; }



        /// <summary>
        /// Returns null when the engine has no shortest route or that route has no segment list.
        /// Otherwise it converts the route with a new AutorouteConverter built on the helper's nav
        /// data, passing the current start data.
        /// </summary>
        public AutorouteRoute GetShortestRoute()
        {
            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator));


            logger.Debug("Getting shortest route from AutorouteGeneratorHandler");
            clsRoute shortestRoute = this.AutorouteGeneratorHandler.GetShortestRoute();
            if (shortestRoute == null)
            {
                logger.Debug("Shortest route from AutorouteGeneratorHandler is null");
                return null;
            }

            if (shortestRoute.RouteSegments == null)
            {
                logger.Debug("Shortest route from AutorouteGeneratorHandler is missing route segments");
                return null;
            }

            logger.Debug("Converting shortest route to AutorouteRoute");
            logger.DebugFormat("Route contains {0} segments", shortestRoute.RouteSegments.Count);
            AutorouteConverter autorouteConverter = new AutorouteConverter(this.AutorouteNAVDataHelperInstance.NAVDataHelperInstance);
            return autorouteConverter.ConvertToAutorouteRoute(shortestRoute, this.AutorouteStartData);
        }

        /// <summary>
        /// The converter is built from the caller's navDataHelper, not this instance's helper. A
        /// null route gives null.
        /// </summary>
        public string GetATCRouteFromRoute(AutorouteRoute route, NavigationDataHelper navDataHelper)
        {
            AutorouteConverter autorouteConverter = new AutorouteConverter(navDataHelper);

            if (route == null)
            {
                return null;
            }
            return autorouteConverter.GetATCRouteFromRoute(route);
        }


        /// <summary>
        /// Returns null when the ATC route or either ICAO code is null or empty, or when the path
        /// is null; an empty path list still passes and is converted.
        /// </summary>
        public RouteGenerationResult GetRouteGenerationResult(
            string atcRoute,
            string departureAirportIcao,
            string destinationAirportIcao,
            List<AutorouteSegment> autoroutePath
            )
        {
            AutorouteConverter autorouteConverter = new AutorouteConverter(this.AutorouteNAVDataHelperInstance.NAVDataHelperInstance);

            if (string.IsNullOrEmpty(atcRoute) || string.IsNullOrEmpty(departureAirportIcao) || string.IsNullOrEmpty(destinationAirportIcao) || autoroutePath == null)
            {
                return null;
            }
            return new RouteGenerationResult(
                atcRoute,
                departureAirportIcao,
                destinationAirportIcao,
                autorouteConverter.ConvertToRouteSegments(autoroutePath));
        }

        public clsRoute GetStartRoute()
        {
            return AutorouteGeneratorHandler.GetStartRoute();
        }

        /// <summary>
        /// Passed straight to the engine with the caller's start data, which need not be the
        /// AutorouteStartData of this instance.
        /// </summary>
        public string ReplacePseudoWaypoints(string atcRoute, clsAutorouteStartData startData)
        {
            return AutorouteGeneratorHandler.ReplacePseudoWaypoints(atcRoute, startData);
        }

        /// <summary>
        /// This is the live object the engine runs with, so changes made through it, as
        /// SetPacotsData makes, affect the next AutoRoute.
        /// </summary>
        public clsAutorouteStartData AutorouteStartData
        {
            get
            {
                return AutorouteGeneratorHandler == null ? null : AutorouteGeneratorHandler.AutorouteStartData;
            }
        }

        private void AutorouteGeneratorHandlerOnAutorouteRouteFound(clsRoute route)
        {
            // The delegate is copied to a local before the null check, so an unsubscribe on
            // another thread between the check and the call can't lead to invoking null.
            AutoFastroutingRouteFoundHandler handler = Autoroute_RouteFound;
            if (handler == null)
            {
                return;
            }

            handler(route);
        }

        private void AutorouteGeneratorHandlerOnAutorouteAction(string strAction)
        {
            AutoFastroutingActionHandler handler = Autoroute_Action;
            if (handler == null)
            {
                return;
            }

            handler(strAction);

        }

        /// <summary>
        /// Airports fall back to user airports built from the given coordinates when their ICAO
        /// code isn't found, the calculation method maps to the engine's enum, and the FIR
        /// avoidance list gets slash delimiters. A null input returns null.
        /// </summary>
        private clsAutorouteStartData ConvertAutoFastroutingInput(IAutoFastroutingInput autoFastroutingInput, NavigationDataHelper navDataHelper)
        {
            if (autoFastroutingInput == null)
            {
                return null;
            }

            List<IPoint> viaList = this.GetPointList(autoFastroutingInput.ViaList);
            List<IPoint> notViaList = this.GetPointList(autoFastroutingInput.NotViaList);


            clsAutorouteStartData autorouteStartData = new clsAutorouteStartData(
                autoFastroutingInput.NavDataConnectionString,
                this.GetAirport(autoFastroutingInput.DepartureAirportIcaoIdentifier, autoFastroutingInput.DepartureAirportLatitude, autoFastroutingInput.DepartureAirportLongitude, navDataHelper),
                this.GetAirport(autoFastroutingInput.DestinationAirportIcaoIdentifier, autoFastroutingInput.DestinationAirportLatitude, autoFastroutingInput.DestinationAirportLongitude, navDataHelper),
                this.ConvertToAutorouteCalcMethod(autoFastroutingInput.CalculationMethod),
                autoFastroutingInput.AircraftCruiseSpeed,
                autoFastroutingInput.DrawWeekendRoutes,
                autoFastroutingInput.LoadNAT)
            {
                STD = autoFastroutingInput.DepartureTime,
                ViaList = viaList,
                NotViaList = notViaList,
                AvoidFIR = this.GetAvoidFIRString(autoFastroutingInput.AvoidFIR),
                MaxRouteDistFactor = autoFastroutingInput.MaxRouteDistanceFactor,
                MaxCourseDiff =  autoFastroutingInput.MaxCourseDiff,
                StarArrDist =autoFastroutingInput.StarArrivalRange,
                ArrDist = autoFastroutingInput.ArrivalRange,
                ACFTType = autoFastroutingInput.AircraftType,
                FromItem = this.GetAutorouteStartItemFromPointId(autoFastroutingInput.FromPointId),
                AllowReturningPseudoWaypoints = autoFastroutingInput.AllowReturningPseudoWaypoints,
                UseLowerAwysNearDest = autoFastroutingInput.AllowUsingLowerAirwaysNearDestination,
                ForceUsingOTS = autoFastroutingInput.ForceUsingOTS,
                WXDirectoryPath = autoFastroutingInput.WXDirectoryPath,
                MetDirectoryPath = autoFastroutingInput.MetDirectoryPath,
                UDWPList = this.GetUserDefinedWaypoints(autoFastroutingInput.UserWaypoints),
                NoUseSidList = this.GetProcedureIdentifiers(autoFastroutingInput.NoUseSids),
                NoUseStarList = this.GetProcedureIdentifiers(autoFastroutingInput.NoUseStars),
                AccountIdentifier = autoFastroutingInput.AccountIdentifier
            };

            try
            {
                // A failure while converting PACOTS tracks is logged and swallowed, so
                // construction still completes; the list then keeps whatever value
                // clsAutorouteStartData gave it.
                autorouteStartData.PACOTSSRSList = this.ConvertSRSData(autoFastroutingInput.PacotsData);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator)).DebugFormat("Error setting PacotsData in AutorouteGenerator: {0}", ex);
            }

            return autorouteStartData;
        }

        /// <summary>
        /// Null or empty input gives an empty list, never null. Null entries and tracks that fail
        /// conversion are dropped, and the rest keep their input order.
        /// </summary>
        private List<clsSRSData> ConvertSRSData(IEnumerable<IAutoFastroutingSRSData> srsDataList)
        {
            List<clsSRSData> convertedSRSDataList = new List<clsSRSData>();

            if (srsDataList == null || !srsDataList.Any())
            {
                return convertedSRSDataList;
            }

            foreach (IAutoFastroutingSRSData srsData in srsDataList)
            {
                if (srsData == null)
                {
                    continue;
                }

                clsSRSData convertedSRSData = this.ConvertSRSData(srsData);
                if (convertedSRSData != null)
                {
                    convertedSRSDataList.Add(convertedSRSData);
                }
            }

            return convertedSRSDataList;

        }
        /// <summary>
        /// Each track keeps its identifier and id, and IsOTSTrack is stored as IsMNPSTrack.
        /// SRSPoints is never null because ConvertSRSPoints always returns a list, which the log
        /// call below relies on.
        /// </summary>
        private clsSRSData ConvertSRSData(IAutoFastroutingSRSData srsData)
        {
            if (srsData == null)
            {
                return null;
            }



            clsSRSData convertedSRSData = new clsSRSData()
            {
                Identifier = srsData.Identifier,
                SRSId = srsData.SRSId,
                IsMNPSTrack = srsData.IsOTSTrack,
                SRSPoints = this.ConvertSRSPoints(srsData.Points)
            };

            ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator)).DebugFormat(
                "PPS-4327 - SRS data: {0} converted. Number of points: {1}", convertedSRSData.Identifier, convertedSRSData.SRSPoints.Count);
            return convertedSRSData;
        }

        /// <summary>
        /// Null or empty input gives an empty list. Points that can't be resolved are left out, so
        /// a track can end up shorter than it was given: five points with one unknown PointId give
        /// four.
        /// </summary>
        private List<clsSRSData.clsSRSPoint> ConvertSRSPoints(IEnumerable<IAutoFastroutingSRSPoint> srsDataPoints)
        {
            List<clsSRSData.clsSRSPoint> convertedSRSPoints = new List<clsSRSData.clsSRSPoint>();

            if (srsDataPoints == null || !srsDataPoints.Any())
            {
                return convertedSRSPoints;
            }

            ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator)).DebugFormat("PPS-4327 - Converting list of SRS points with: {0} items.", srsDataPoints.Count());

            foreach (IAutoFastroutingSRSPoint srsDataPoint in srsDataPoints)
            {
                if (srsDataPoint == null)
                {
                    continue;
                }

                clsSRSData.clsSRSPoint convertedSRSPoint = this.ConvertSRSPoint(srsDataPoint);
                if (convertedSRSPoint != null)
                {
                    convertedSRSPoints.Add(convertedSRSPoint);
                }
            }

            ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator)).DebugFormat("PPS-4327 - Finished converting list of SRS points result has: {0} items.", convertedSRSPoints.Count());
            return convertedSRSPoints;
        }

        private clsSRSData.clsSRSPoint ConvertSRSPoint(IAutoFastroutingSRSPoint srsDataPoint)
        {
            if (srsDataPoint == null)
            {
                return null;
            }

            ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator)).DebugFormat("PPS-4327 - Converting SRS point: {0} with PointId: {1}.", srsDataPoint.Identifier, srsDataPoint.PointId);
            // Each point fetches GetAllWaypoints(false) and searches it in order for the first
            // waypoint with a matching PointId.
            IPoint point = this.AutorouteNAVDataHelperInstance.NAVRepo.GetAllWaypoints(false).FirstOrDefault(wp => wp.PointId == srsDataPoint.PointId);
            if (point == null)
            {
                ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator)).DebugFormat("PPS-4327 - Error converting SRS point: {0} - nav point with PointId: {1} not found in the database.", srsDataPoint.Identifier, srsDataPoint.PointId);
                return null;
            }

            // The point's Number is paired with the resolved nav point; the input identifier is
            // used only for logging.
            clsSRSData.clsSRSPoint convertedSRSDataPoint = new clsSRSData.clsSRSPoint(srsDataPoint.Number, point);

            ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator)).DebugFormat("PPS-4327 - SRS point: {0} converted.", srsDataPoint.Identifier);
            return convertedSRSDataPoint;
        }

        /// <summary>
        /// Copies the airport, procedure and enroute point identifiers into engine objects. Null
        /// entries are skipped, and a null or empty list gives an empty list.
        /// </summary>
        private List<AutorouteProcedureIdentifier> GetProcedureIdentifiers(List<IProcedureIdentifier> procedureIdentifiers)
        {
            List<AutorouteProcedureIdentifier> convertedProcedureIdentifiers = new List<AutorouteProcedureIdentifier>();

            if (procedureIdentifiers == null || !procedureIdentifiers.Any())
            {
                return convertedProcedureIdentifiers;
            }

            foreach (IProcedureIdentifier procedureIdentifier in procedureIdentifiers)
            {
                if (procedureIdentifier == null)
                {
                    continue;
                }
                AutorouteProcedureIdentifier autorouteProcedureIdentifier = new AutorouteProcedureIdentifier()
                {
                    AirportIdentifier = procedureIdentifier.AirportIdentifier,
                    ProcedureIdentifier = procedureIdentifier.ProcedureIdentifier,
                    EnroutePointIdentifier = procedureIdentifier.EnroutePointIdentifier
                };
                convertedProcedureIdentifiers.Add(autorouteProcedureIdentifier);
            }


            return convertedProcedureIdentifiers;
        }

        /// <summary>
        /// A missing or unparsable frequency and a missing position come through as float.MinValue.
        /// The constant arguments (short zero, "U", empty string) are passed as they stand, and FIR
        /// is set after construction.
        /// </summary>
        private List<clsUDWPData> GetUserDefinedWaypoints(List<IUserWaypoint> userWaypoints)
        {
            List<clsUDWPData> convertedUserWaypoints = new List<clsUDWPData>();

            if (userWaypoints == null || !userWaypoints.Any())
            {
                return convertedUserWaypoints;
            }

            foreach (IUserWaypoint userWaypoint in userWaypoints)
            {
                if (userWaypoint == null)
                {
                    continue;
                }

                clsUDWPData convertedUserWaypoint = new clsUDWPData(
                    userWaypoint.Identifier,
                    userWaypoint.ICAO,
                    GetFrequencyAsFloat(userWaypoint.Frequency),
                    GetPositionLatitudeAsFloat(userWaypoint.Position),
                    GetPositionLongitudeAsFloat(userWaypoint.Position),
                    (short)0,
                    "U",
                    string.Empty,
                    userWaypoint.Name)
                {
                     FIR = userWaypoint.FIR
                };

                convertedUserWaypoints.Add(convertedUserWaypoint);
            }

            return convertedUserWaypoints;
        }

        /// <summary>
        /// Example: "112.50" gives 112.5f, while "", null or "112,50" give float.MinValue, because
        /// NumberStyles.Float allows no group separator.
        /// </summary>
        private float GetFrequencyAsFloat(string frequency)
        {
            if (string.IsNullOrEmpty(frequency))
            {
                return float.MinValue;
            }

            double frequencyValue = double.MinValue;
            // Parsing uses the invariant culture, so a dot is the decimal separator whatever the
            // server culture is.
            bool parsedOk = double.TryParse(frequency, NumberStyles.Float, CultureInfo.InvariantCulture, out frequencyValue);
            if (!parsedOk)
            {
                return float.MinValue;
            }

            // Narrowing from double to float keeps only about seven significant digits.
            return (float)frequencyValue;
            
        }

        /// <summary>
        /// A null position yields Single.MinValue here and in the longitude method below; otherwise
        /// the double value is narrowed to float.
        /// </summary>
        private float GetPositionLatitudeAsFloat(Utility.ASGeometry.Coordinates.ISphericalCoordinate position)
        {
            if (position == null)
            {
                return Single.MinValue;
            }

            return Convert.ToSingle(position.Latitude);
        }

        private float GetPositionLongitudeAsFloat(Utility.ASGeometry.Coordinates.ISphericalCoordinate position)
        {
            if (position == null)
            {
                return Single.MinValue;
            }

            return Convert.ToSingle(position.Longitude);
        }

        /// <summary>
        /// PointId 0 means no start point and gives null, as does an id that isn't found.
        /// </summary>
        private AutorouteStartItem GetAutorouteStartItemFromPointId(int pointId)
        {
            if (pointId == 0)
            {
                return null;
            }

            IPoint point = this.GetPointFromId(pointId);
            if (point == null)
            {
                return null;
            }

            return new AutorouteStartItem(point);
        }

        /// <summary>
        /// Example: "EDGG EDMM" becomes "/EDGG EDMM", then "/EDGG EDMM/", then "/EDGG/EDMM/".
        /// "/EDGG/" is returned unchanged, and null or empty gives an empty string.
        /// </summary>
        private string GetAvoidFIRString(string avoidFir)
        {
            if (string.IsNullOrEmpty(avoidFir))
            {
                return string.Empty;
            }            

            string retValue = avoidFir;

            if (!retValue.StartsWith("/"))
            {
                retValue = "/" + retValue;
            }

            if (!retValue.EndsWith("/"))
            {
                retValue = retValue + "/";
            }
            return retValue.Replace(" ", "/");
        }

        /// <summary>
        /// Each non-null input yields exactly one point. User-defined entries are built from the
        /// input, and others are looked up by id and rebuilt from the input fields if missing, so
        /// the output count equals the number of non-null inputs.
        /// </summary>
        private List<IPoint> GetPointList(List<IAutoFastroutingPoint> pointList)
        {
            List<IPoint> convertedPointList = new List<IPoint>();
            if (pointList == null || !pointList.Any())
            {
                return convertedPointList;
            }

            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator));
            logger.Debug("Converting pointList: " + pointList.Count);

            foreach (IAutoFastroutingPoint autoFastroutingPoint in pointList)
            {
                if (autoFastroutingPoint == null)
                {
                    continue;
                }

                IPoint point = null;
                if (autoFastroutingPoint.IsPointUserDefined)
                {
                    point = this.GetUserDefinedPoint(autoFastroutingPoint.PointId, autoFastroutingPoint.Latitude, autoFastroutingPoint.Longitude, autoFastroutingPoint.FIR,
                        autoFastroutingPoint.Identifier, autoFastroutingPoint.Name);
                }
                else
                {
                    logger.Debug("Getting point from pointid");
                    point = this.GetPointFromId(autoFastroutingPoint.PointId);
                }

                //For some reason the autoroute algorithm is not working as it should if the point does not exist in the nav data, for now we allow
                //generating a point if it does not exist in nav data as we do have all the information we need to generate it
                if (point == null)
                {
                    point = new EPoint(autoFastroutingPoint.PointId, autoFastroutingPoint.Latitude, autoFastroutingPoint.Longitude,
                        autoFastroutingPoint.FIR, autoFastroutingPoint.FIR, autoFastroutingPoint.Identifier, this.GetIcaoFromFIR(autoFastroutingPoint.FIR), "0", string.Empty,
                        autoFastroutingPoint.Name);
                }

                convertedPointList.Add(point);
            }

            return convertedPointList;

            
        }

        /// <summary>
        /// ShortestTime maps to the time criterion; ShortestDistance and any other value fall
        /// through to distance.
        /// </summary>
        private AutorouteCalcMethod ConvertToAutorouteCalcMethod(CalculationMethod calculationMethod)
        {
            switch (calculationMethod)
            {
                case CalculationMethod.ShortestTime:
                    return AutorouteCalcMethod.eCritTime;

                case CalculationMethod.ShortestDistance:
                default:
                    return AutorouteCalcMethod.eCritDist;
            }

        }

        /// <summary>
        /// When the ICAO code isn't found, a user airport is built with that code as Id and the
        /// given coordinates, so the start data never gets a null airport from here.
        /// </summary>
        private clsAPT GetAirport(string airportIcaoIdentifier, double airportLatitude, double airportLongitude, NavigationDataHelper navDataHelper)
        {
            clsAPT airport = navDataHelper.FindApt(airportIcaoIdentifier);
            if (airport == null)
            {
                airport = new clsUserAptData
                {
                    Id = airportIcaoIdentifier, Position = new clsPosition(airportLatitude, airportLongitude)
                };
            }


            return airport;
        }

        private IPoint GetPointFromId(int pointId)
        {
            return AutorouteNAVDataHelperInstance.GetPointFromId(pointId);
        }

        /// <summary>
        /// Items missing a point or a position are skipped, and the point's own IsUserDefined flag
        /// decides how AddStartRouteItem adds it.
        /// </summary>
        private void AddStartRouteItems(RouteGenerationInput input)
        {
            if (input == null || input.StartRouteItems == null || !input.StartRouteItems.Any())
            {
                return;
            }

            foreach (IStartRouteItem startRouteItem in input.StartRouteItems)
            {
                if (startRouteItem == null || startRouteItem.Point == null || startRouteItem.Point.PointPosition == null)
                {
                    continue;
                }
                AddStartRouteItem(startRouteItem.Point, startRouteItem.Flightlevel, startRouteItem.AirwayIdentifier, startRouteItem.ConnectionType, startRouteItem.Point.IsUserDefined);
            }
        }

        /// <summary>
        /// The FIR identifier fills both FIR arguments of the EPoint and the other string fields
        /// are left empty; the "U" and 6 values are passed as they stand.
        /// </summary>
        private EUserWaypoint GetUserDefinedPoint(int pointId, double pointLatitude, double pointLongitude, string pointFirIdentifier, string pointIdentifier, string pointName)
        {
            return new EUserWaypoint(new EPoint(pointId, pointLatitude, pointLongitude, pointFirIdentifier, pointFirIdentifier, pointIdentifier, string.Empty, string.Empty, string.Empty, pointName), "U", 6);


            
        }

        /// <summary>
        /// User-defined start items are always built from their own fields. Others are looked up by
        /// PointId and rebuilt only when the identifier is set and the position isn't 0/0; if
        /// neither works, null is returned.
        /// </summary>
        private AutorouteStartItem ConvertAutorouteStartItem(IAutorouteStartItem startItem)
        {
            if (startItem == null)
            {
                return null;
            }

            IPoint point = null;
            if (startItem.Type == AutorouteStartItemType.UserDefinedWaypoint)
            {
                point = GetUserDefinedPoint(startItem.PointId, startItem.Latitude, startItem.Longitude, startItem.FIR, startItem.Identifier, startItem.Name);
            }
            else
            {
                point = this.GetPointFromId(startItem.PointId);
                if (point == null && !string.IsNullOrEmpty(startItem.Identifier) && IsValidPosition(startItem.Latitude, startItem.Longitude))
                {
                    //For some reason the autoroute algorithm is not working as it should if the waypoint does not exist in the nav data, for now we allow
                    //generating a waypoint as we do have all the information we need to generate it
                    point = new EPoint(startItem.PointId, startItem.Latitude, startItem.Longitude,
                        startItem.FIR, startItem.FIR, startItem.Identifier, GetIcaoFromFIR(startItem.FIR), "0", string.Empty,
                        startItem.Name);
                }
            }

            AutorouteStartItem convertedStartItem = null;

            if (point == null)
            {
                return convertedStartItem;
            }

            convertedStartItem = new AutorouteStartItem(point);

            // Only EUserWaypoint points get the user-waypoint item type; looked-up or rebuilt
            // points keep the type AutorouteStartItem gives by default.
            if (point is EUserWaypoint)
            {
                convertedStartItem.Type = AutorouteItemType.eUDWP;
            }

            return convertedStartItem;
        }

        /// <summary>
        /// Uses the same lookup-then-rebuild rule as non-user start items; there is no separate
        /// user-defined branch for end items.
        /// </summary>
        private AutorouteEndItem ConvertAutorouteEndItem(IAutorouteEndItem endItem)
        {
            if (endItem == null)
            {
                return null;
            }

            IPoint point = null;

            point = this.GetPointFromId(endItem.PointId);
            if (point == null && !string.IsNullOrEmpty(endItem.Identifier) && IsValidPosition(endItem.Latitude, endItem.Longitude))
            {
                //For some reason the autoroute algorithm is not working as it should if the waypoint does not exist in the nav data, for now we allow
                //generating a waypoint as we do have all the information we need to generate it
                point = new EPoint(endItem.PointId, endItem.Latitude, endItem.Longitude,
                    endItem.FIR, endItem.FIR, endItem.Identifier, GetIcaoFromFIR(endItem.FIR), "0", string.Empty,
                    endItem.Name);
            }


            AutorouteEndItem convertedEndItem = null;

            if (point == null)
            {
                return convertedEndItem;
            }

            convertedEndItem = new AutorouteEndItem(point);

            return convertedEndItem;
        }

        /// <summary>
        /// Example: "EDGG" gives "ED"; a null, empty or one-character code gives an empty string.
        /// </summary>
        private string GetIcaoFromFIR(string firIcaoIdentifier)
        {
            if (string.IsNullOrEmpty(firIcaoIdentifier) || firIcaoIdentifier.Length < 2)
            {
                return string.Empty;
            }

            return firIcaoIdentifier.Substring(0, 2);

        }

        /// <summary>
        /// A position is invalid only when both coordinates are zero: latitude 0 with longitude 10
        /// counts as valid, and no range check is made.
        /// </summary>
        private bool IsValidPosition(double latitude, double longitude)
        {
            if (Math.Abs(latitude) < Double.Epsilon && Math.Abs(longitude) < Double.Epsilon)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// The route's string form is used as the ATC route text.
        /// </summary>
        private string GetATCRoute(clsRoute route)
        {
            return route.ToString();
        }

        /// <summary>
        /// Example: ABC at 50.1,8.6 and DEF without a position give "ABC (50.1,8.6);DEF", with the
        /// numbers formatted in the current culture. A null or empty list gives "None", and a list
        /// holding only nulls gives an empty string.
        /// </summary>
        private string GetMapItemsListAsString(List<IPoint> pointList)
        {
            ASLog logger = ASLogManager.Instance.GetLogger(typeof(AutorouteGenerator));
            logger.DebugFormat("GetMapItemsListAsString called");
            string convertedListString = string.Empty;
            if(pointList == null || !pointList.Any())
            {
                return "None";
            }
            
            logger.DebugFormat("Iterating through pointList");

            foreach (IPoint point in pointList)
            {
                if (point == null)
                {
                    continue;
            }
                string currentPointString = point.Identifier;


                logger.DebugFormat("point.Identifer = " + point.Identifier);

                if (point.Position != null)
                {
                    currentPointString += string.Format(" ({0},{1})", point.Position.Latitude, point.Position.Longitude);
                }

                // The separator is added only once the built string is non-empty, so a leading
                // point with an empty identifier and no position adds neither text nor a
                // separator.
                if (string.IsNullOrEmpty(convertedListString))
                {
                    convertedListString = currentPointString;
                }
                else
                {
                    convertedListString += ";" + currentPointString;
                }
                
            }

           
            return convertedListString;
        }

        /// <summary>
        /// Replaces the PACOTS track list in the shared start data with a list built from the given
        /// sequence; null leaves the current list in place.
        /// </summary>
        public void SetPacotsData(IEnumerable<clsSRSData> pacotsData)
        {
            if (pacotsData == null)
            {
                return;
            }
            this.AutorouteStartData.PACOTSSRSList = pacotsData.ToList();
        }

       

        
    }
}
