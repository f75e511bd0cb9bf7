/*
 * Wraps one AutorouteGenerator engine so that callers can work only with the wrapper's interface
 * types. The constructor checks the user and the input, builds the engine's input object from the
 * wrapper input, creates the engine and subscribes to its two events. Each public routing method
 * turns wrapper start items, end items and limit settings into engine types and forwards the call.
 * Results come back in two ways: GetShortestRoute and GetStartRoute convert them through
 * AutoFastroutingConverter, and the engine's events are raised again after conversion. One engine
 * instance lives for the whole life of the wrapper and holds all routing state.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelnoTix.Legacy.AutoFastroutingWrapper.Converter;
using SelnoTix.Legacy.AutoFastroutingWrapper.Converter.AutorouteToFastrouting;
using SelnoTix.Legacy.AutoFastroutingWrapper.Converter.FastroutingToAutoroute;
using SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces;
using SelnoTix.Legacy.AutorouteClasses;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.AutoFastrouting;
using SelnoTix.Utility.AutoFastrouting.Model;
using SelnoTix.Utility.AutoFastrouting.Model.Interface;
using SelnoTix.Domain.ASNAV.Entity;
// The engine's request types (the wrapper's own converter classes carry the wrapper interfaces).
using AutoFastroutingPoint = SelnoTix.Utility.AutoFastrouting.Model.AutoFastroutingPoint;
using AutoFastroutingSRSData = SelnoTix.Utility.AutoFastrouting.Model.AutoFastroutingSRSData;
using AutoFastroutingSRSPoint = SelnoTix.Utility.AutoFastrouting.Model.AutoFastroutingSRSPoint;
using AutorouteStartItem = SelnoTix.Utility.AutoFastrouting.Model.AutorouteStartItem;
using AutorouteEndItem = SelnoTix.Utility.AutoFastrouting.Model.AutorouteEndItem;
using AutorouteProcedureIdentifier = SelnoTix.Utility.AutoFastrouting.Model.AutorouteProcedureIdentifier;

namespace SelnoTix.Legacy.AutoFastroutingWrapper
{
    /// <summary>
    /// Generates an Autoroute (complete or connected to a point) using SelnoTix.Utility.AutoFastrouting.AutorouteGenerator
    /// </summary>
    public class AutoFastroutingGenerator
    {
        private bool m_ShouldEnableDebug;

        #region Constructor
        /// <summary>
        /// Checks run in a fixed order: the user and its current account, then the input object,
        /// then its NavData connection string. The first one that fails throws a plain Exception,
        /// and no engine is created.
        /// </summary>
        public AutoFastroutingGenerator(IAutoFastroutingWrapperUser user, IAutoFastroutingWrapperInput autoFastroutingInput)
        {
            if (user == null || user.CurrentAccount == null)
            {
                throw new Exception("AutoFastroutingGenerator could not be created - Reason: Missing or invalid user");
            }

            if (autoFastroutingInput == null)
            {
                throw new Exception("AutoFastroutingGenerator could not be created - Reason: Missing AutoFastroutingInput");
            }

            if (string.IsNullOrEmpty(autoFastroutingInput.NavDataConnectionString))
            {
                throw new Exception("AutoFastroutingGenerator could not be created - Reason: Missing NavDataConnectionString");
            }
            
            User = user;
            AutoFastroutingInput = autoFastroutingInput;

            // The input was checked above, so this call gets a non-null argument and returns a
            // built object. A failure while converting PACOTS data is logged inside the conversion
            // and does not stop construction.
            var convertedFastroutingAutoFastroutingInput = ConvertAutoFastroutingInput(autoFastroutingInput);

            WriteToDebugLog(autoFastroutingInput);
            // The engine gets a copy built from the wrapper input's values at this moment. The
            // AutoFastroutingInput property still refers to the caller's original object.
            AutorouteGenerator = new AutorouteGenerator(convertedFastroutingAutoFastroutingInput);
            // These subscriptions forward engine notifications through the wrapper's own events.
            // The handlers convert the data first, so subscribers never see engine types.
            AutorouteGenerator.Autoroute_Action += AutorouteGeneratorOnAutorouteAction;
            AutorouteGenerator.Autoroute_RouteFound += AutorouteGeneratorOnAutorouteRouteFound;
        }

        private void WriteToDebugLog(IAutoFastroutingWrapperInput autoFastroutingInput)
        {
            
        }
        #endregion
        #region Properties

        public IAutoFastroutingWrapperUser User { get; }

        public IAutoFastroutingWrapperInput AutoFastroutingInput { get; }

        /// <summary>
        /// Created once in the constructor and never replaced. Start route items added through
        /// AddStartRouteItem therefore reach the same engine that AutoRoute, AutoRouteToWaypoint
        /// and GetShortestRoute use later.
        /// </summary>
        private AutorouteGenerator AutorouteGenerator { get; }

        #endregion

        #region public methods
        #region AutoRoute
        public void AutoRoute(IAutorouteWrapperStartItem fromItem, int flightLevel, LimitSetting limitSetting, bool reloadSegments)
        {
            // Both the start data and its PACOTS list may be null. When either is null, the
            // diagnostic log is skipped and routing still runs.
            if (AutorouteGenerator.AutorouteStartData != null && AutorouteGenerator.AutorouteStartData.PACOTSSRSList != null)
            {
                // Null entries are left out of both counts. For example, entries [MNPS track,
                // null, other, MNPS track] log 2 PACOTS tracks and 1 connecting route.
                int numberOfPacotsTracks = AutorouteGenerator.AutorouteStartData.PACOTSSRSList.Where(s => s != null && s.IsMNPSTrack).Count();
                int numberOfConnectingRoutes = AutorouteGenerator.AutorouteStartData.PACOTSSRSList.Where(s => s != null && !s.IsMNPSTrack).Count();
                ASLogManager.Instance.GetLogger(typeof(AutoFastroutingGenerator)).DebugFormat("AutorouteGenerator.AutoRoute called - number of PACOTS tracks: {0} - number of connecting routes: {1}",
                    numberOfPacotsTracks, numberOfConnectingRoutes);
            }
            // A null fromItem reaches the engine as null, because ConvertStartItem returns null
            // for it. The limit setting is mapped to the engine enum, and any value other than
            // Normal or Quick becomes Extensive.
            AutorouteGenerator.AutoRoute(ConvertStartItem(fromItem), flightLevel, ConvertLimitSetting(limitSetting), reloadSegments);
        }

        /// <summary>
        /// Writes the start data to a new file in an "AutorouteStartupData" folder under the system
        /// temp path. The folder is created if it does not exist. Each call uses a fresh GUID as
        /// the file name, so earlier dumps are kept and never overwritten.
        /// </summary>
        private void SerializeAutorouteStartData(clsAutorouteStartData autorouteStartData)
        {
            var temporaryDirectoryPath = new DirectoryInfo(Path.Combine(Path.GetTempPath(), "AutorouteStartupData" ));
            if (!temporaryDirectoryPath.Exists)
            {
                temporaryDirectoryPath.Create();
            }

            var fileName = Guid.NewGuid().ToString();
            var file = new FileInfo(Path.Combine(temporaryDirectoryPath.FullName, fileName));
            SerializeAutorouteStartData(autorouteStartData, file);
        }

        /// <summary>
        /// The StreamWriter created from a path creates the file, or replaces it if it exists. The
        /// using block disposes the writer even when Serialize throws.
        /// </summary>
        private void SerializeAutorouteStartData(clsAutorouteStartData autorouteStartData, FileInfo file)
        {
            var serializer = new AutorouteStartDataSerializer();
            using (StreamWriter sw = new StreamWriter(file.FullName))
            {
                serializer.Serialize(sw, autorouteStartData);
                sw.Close();
            }
        }
        #endregion
        #region AutoRouteToWaypoint
        public void AutoRouteToWaypoint(IAutorouteWrapperStartItem fromItem, IAutorouteWrapperEndItem endItem, int flightLevel, int atcFlightLevel, LimitSetting limitSetting, bool reloadSegments)
        {
            // The end item is reduced to its PointId by ConvertEndItem. The start item and limit
            // setting are converted the same way as in AutoRoute.
            AutorouteGenerator.AutoRouteToWaypoint(ConvertStartItem(fromItem), ConvertEndItem(endItem), flightLevel, ConvertLimitSetting(limitSetting), reloadSegments);
        }
        #endregion
        #region AddStartRoute
        public void AddStartRouteItems(List<AutorouteStartRouteItem> autorouteStartRouteItems)
        {
            // A null or empty list returns at once, and the engine is not called.
            if (autorouteStartRouteItems == null || !autorouteStartRouteItems.Any())
            {
                return;
            }

            // Items are forwarded one by one in list order. Each one becomes a separate engine
            // call through AddStartRouteItem.
            foreach (var autorouteStartRouteItem in autorouteStartRouteItems)
            {
                AddStartRouteItem(autorouteStartRouteItem.Identifier,
                                                        autorouteStartRouteItem.FirIdentifier,
                                                        autorouteStartRouteItem.Latitude,
                                                        autorouteStartRouteItem.Longitude,
                                                        autorouteStartRouteItem.PointId,
                                                        autorouteStartRouteItem.Flightlevel,
                                                        autorouteStartRouteItem.AirwayId,
                                                        autorouteStartRouteItem.ConnectionType,
                                                        autorouteStartRouteItem.IsPointUserDefined);
            }            
        }

        public void AddStartRouteItem(string identifier, string firIdentifier, double latitude, double longitude, int pointId, int flightlevel, string airwayId, string connType, bool isUserDefinedPoint)
        {
            // Packs the identifiers, the FIR and the latitude/longitude into a Point entity. The
            // user-defined flag is set on the point and is also passed to the engine as its own
            // argument below.
            var addedStartPoint = new Point()
                                  {
                                      PointId = pointId,
                                      PointIdentifier = identifier,
                                      PointFIRIdentifier = firIdentifier,
                                      PointPosition = new Position() {Latitude = latitude, Longitude = longitude},
                                      IsUserDefined = isUserDefinedPoint
                                  };

            AutorouteGenerator.AddStartRouteItem(addedStartPoint, flightlevel, airwayId, connType, isUserDefinedPoint);
        }
        #endregion
        #region DebugSegmentIdentifierMatch
        public string DebugSegmentIdentifierMatch
        {
            get
            {
                // Returns an empty string when there is no engine, so the getter never throws for
                // that reason.
                return AutorouteGenerator == null ? string.Empty : AutorouteGenerator.DebugSegmentIdentifierMatch;
            }
            set
            {
                // With no engine, the assigned value is silently dropped.
                if (AutorouteGenerator == null)
                {
                    return;
                }

                AutorouteGenerator.DebugSegmentIdentifierMatch = value;
            }
        }
        #endregion
        #region GetShortestRoute
        public IAutoFastroutingWrapperRoute GetShortestRoute()
        {
            AutorouteRoute route = null;
            // Any exception from the engine is logged at debug level and swallowed. The route then
            // stays null and is handled by the fallback below.
            try
            {
                route = AutorouteGenerator.GetShortestRoute();
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(AutoFastroutingGenerator)).DebugFormat("Error getting shortest route from AutoFastrouting.AutorouteGenerator: {0}", e);
            }
            if (route == null)
            {
                return new AutoGeneratedRoute() { ErrorString = AutorouteGenerator.ErrorString };
            }
            var convertedSourceRoute = AutoFastroutingConverter.ConvertRoute(route, true);
            if (convertedSourceRoute == null)
            {
                // A conversion that yields null is reported the same way as a missing route, using
                // the engine's current ErrorString.
                return new AutoGeneratedRoute() { ErrorString = AutorouteGenerator.ErrorString };
            }
            return convertedSourceRoute;
        }
        #endregion
        #region GetStartRoute
        public IAutoFastroutingWrapperRoute GetStartRoute()
        {
            // Unlike GetShortestRoute, this has no exception handling and no fallback object.
            // Engine exceptions propagate to the caller, and the result is whatever the converter
            // returns.
            return AutoFastroutingConverter.ConvertRoute(AutorouteGenerator.GetStartRoute());
        }
        #endregion
        #endregion
        #region Event Handlers
        private void AutorouteGeneratorOnAutorouteRouteFound(clsRoute route)
        {
            // The handler is copied to a local before the null check. A subscriber removed on
            // another thread between the check and the call then cannot cause a
            // NullReferenceException.
            AutoFastroutingRouteFoundHandler handler = Autoroute_RouteFound;
            if (handler != null)
            {
                // The engine's route is converted once per event, using
                // FastroutingToAutorouteConverter.
                handler(FastroutingToAutorouteConverter.ConvertRoute(route));
            }
        }

        private void AutorouteGeneratorOnAutorouteAction(string action)
        {
            // Same local-copy pattern as the route handler. The action text is passed on
            // unchanged.
            AutoFastroutingActionHandler handler = Autoroute_Action;
            if (handler != null)
            {
                handler(action);
            }
        }
        #endregion
        #region Events
        /// <summary>
        /// Raised for each engine action message.
        /// </summary>
        public event AutoFastroutingActionHandler Autoroute_Action;
        /// <summary>
        /// Raised with the route already converted to the wrapper route interface.
        /// </summary>
        public event AutoFastroutingRouteFoundHandler Autoroute_RouteFound;
        #endregion
        #region private methods
        #region Convert AutoFastroutingInput
        /// <summary>
        /// Scalar settings are copied one to one. Every list is converted into a new engine-typed
        /// list, and a null or empty source list becomes an empty list, never null.
        /// </summary>
        private IAutoFastroutingInput ConvertAutoFastroutingInput(IAutoFastroutingWrapperInput autoFastroutingInput)
        {
            if (autoFastroutingInput == null)
            {
                return null;
            }

            var input = new AutoFastroutingInput
                        {
                            NavDataConnectionString = autoFastroutingInput.NavDataConnectionString,
                            DepartureAirportIcaoIdentifier = autoFastroutingInput.DepartureAirportIcaoIdentifier,
                            DepartureAirportLatitude = autoFastroutingInput.DepartureAirportLatitude,
                            DepartureAirportLongitude = autoFastroutingInput.DepartureAirportLongitude,
                            DestinationAirportIcaoIdentifier = autoFastroutingInput.DestinationAirportIcaoIdentifier,
                            DestinationAirportLatitude = autoFastroutingInput.DestinationAirportLatitude,
                            DestinationAirportLongitude = autoFastroutingInput.DestinationAirportLongitude,
                            CalculationMethod = ConvertCalculationMethod(autoFastroutingInput.CalculationMethod),
                            AircraftCruiseSpeed = autoFastroutingInput.AircraftCruiseSpeed,
                            DrawWeekendRoutes = autoFastroutingInput.DrawWeekendRoutes,
                            LoadNAT = autoFastroutingInput.LoadNAT,
                            ViaList = ConvertPointList(autoFastroutingInput.ViaList),
                            NotViaList = ConvertPointList(autoFastroutingInput.NotViaList),
                            AvoidFIR = autoFastroutingInput.AvoidFIR,
                            MaxRouteDistanceFactor = autoFastroutingInput.MaxRouteDistanceFactor,
                            MaxCourseDiff = autoFastroutingInput.MaxCourseDiff,
                            StarArrivalRange = autoFastroutingInput.StarArrivalRange,
                            ArrivalRange = autoFastroutingInput.ArrivalRange,
                            FromPointIdentifier = autoFastroutingInput.FromPointIdentifier,
                            FromPointFirIdentifier = autoFastroutingInput.FromPointFirIdentifier,
                            FromPointLatitude = autoFastroutingInput.FromPointLatitude,
                            FromPointLongitude = autoFastroutingInput.FromPointLongitude,
                            ForceUsingOTS = autoFastroutingInput.ForceUsingOTS,
                            AircraftType = autoFastroutingInput.AircraftType,
                            FromPointId = autoFastroutingInput.FromPointId,
                            AllowReturningPseudoWaypoints = autoFastroutingInput.AllowReturningPseudoWaypoints,
                            AllowUsingLowerAirwaysNearDestination = autoFastroutingInput.AllowUsingLowerAirwaysNearDestination,
                            MetDirectoryPath = autoFastroutingInput.MetDirectoryPath,
                            WXDirectoryPath = autoFastroutingInput.WXDirectoryPath,
                            NoUseSids = ConvertNoUseSids(autoFastroutingInput.NoUseSids),
                            NoUseStars = ConvertNoUseStars(autoFastroutingInput.NoUseStars),
                            UserWaypoints = ConvertUserWaypoints(autoFastroutingInput.UserWaypoints),
                            AccountIdentifier = autoFastroutingInput.AccountIdentifier
                        };
            // PACOTS conversion runs separately inside try. If it fails, PacotsData keeps its
            // default value and the rest of the input is still returned.
            try
            {
                input.PacotsData = ConvertSRSData(autoFastroutingInput.PacotsList);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(AutoFastroutingGenerator)).DebugFormat("Error setting PacotsData in AutoFastrouting.AutorouteGenerator: {0}", e);
            }
            return input;
        }

        /// <summary>
        /// Turns the wrapper PACOTS list into engine SRS data, keeping the list order. Null
        /// entries, and entries left without points after conversion, are skipped. For example, [A
        /// with 2 points, null, B with 0 points] yields a list that holds only A.
        /// </summary>
        private IEnumerable<IAutoFastroutingSRSData> ConvertSRSData(List<IAutoFastroutingWrapperSRSData> srsDataList)
        {
            ASLogManager.Instance.GetLogger(typeof(AutoFastroutingGenerator)).Debug("PPS-4327 - Converting Pacots Data");
            var list = new List<IAutoFastroutingSRSData>();
            if (srsDataList == null || !srsDataList.Any())
            {
                return list;
            }
            foreach (var srsData in srsDataList)
            {
                if (srsData == null)
                {
                    continue;
                }
                var convertedData = ConvertSRSData(srsData);
                if (convertedData == null)
                {
                    continue;
                }
                // Points is never null here, because ConvertSRSPoints returns an empty list for
                // null input. An entry whose source points were null or all null is therefore
                // caught by the emptiness test.
                if (convertedData.Points == null || !convertedData.Points.Any())
                {
                    ASLogManager.Instance.GetLogger(typeof(AutoFastroutingGenerator)).DebugFormat("Pacots Data: {0} skipped due to missing points", convertedData.Identifier);
                    continue;
                }
                ASLogManager.Instance.GetLogger(typeof(AutoFastroutingGenerator)).DebugFormat("PPS-4327 - Pacots Data: {0} converted - number of points: {1}",
                    convertedData.Identifier, convertedData.Points.Count());
                list.Add(convertedData);
            }
            return list;
        }

        /// <summary>
        /// Copies the identifier, the OTS track flag and the SRS id. It then converts the point
        /// list, which also drops any null points.
        /// </summary>
        private IAutoFastroutingSRSData ConvertSRSData(IAutoFastroutingWrapperSRSData srsData)
        {
            if (srsData == null)
            {
                return null;
            }
            ASLogManager.Instance.GetLogger(typeof(AutoFastroutingGenerator)).DebugFormat("PPS-4327 - Converting Pacots Data: {0}", srsData.Identifier);
            return new AutoFastroutingSRSData()
                   {
                       Identifier = srsData.Identifier,
                       IsOTSTrack = srsData.IsOTSTrack,
                       SRSId = srsData.SRSId,
                       Points = ConvertSRSPoints(srsData.Points)
                   };
        }

        /// <summary>
        /// A null list gives an empty list. Null points are skipped, and the remaining points keep
        /// their order.
        /// </summary>
        private List<IAutoFastroutingSRSPoint> ConvertSRSPoints(List<IAutoFastroutingWrapperSRSPoint> srsDataPoints)
        {
            var list = new List<IAutoFastroutingSRSPoint>();
            if (srsDataPoints == null)
            {
                return list;
            }
            foreach (var srsDataPoint in srsDataPoints)
            {
                if (srsDataPoint == null)
                {
                    continue;
                }
                var convertedPoint = ConvertSRSPoint(srsDataPoint);
                if (convertedPoint == null)
                {
                    continue;
                }
                list.Add(convertedPoint);
            }
            return list;
        }

        /// <summary>
        /// Only the PointId is carried over into the engine point.
        /// </summary>
        private IAutoFastroutingSRSPoint ConvertSRSPoint(IAutoFastroutingWrapperSRSPoint srsDataPoint)
        {
            if (srsDataPoint == null)
            {
                return null;
            }
            return new AutoFastroutingSRSPoint()
                   {
                       PointId = srsDataPoint.PointId,
                   };

        }

        /// <summary>
        /// Used for both the via list and the not-via list. Each point is reduced to its PointId,
        /// and the order is kept.
        /// </summary>
        private List<IAutoFastroutingPoint> ConvertPointList(List<IAutoFastroutingWrapperPoint> pointList)
        {
            var list = new List<IAutoFastroutingPoint>();
            if (pointList == null || !pointList.Any())
            {
                return list;
            }

            foreach (var point in pointList)
            {
                var point2 = new AutoFastroutingPoint { PointId = point.PointId };
                list.Add(point2);
            }

            return list;
        }

        /// <summary>
        /// Each wrapper waypoint becomes an EUserWaypoint built from an EPoint. The EPoint carries
        /// the waypoint's position, FIR, identifier, ICAO code, magnetic variation, frequency and
        /// name. The output keeps the input order.
        /// </summary>
        private List<IUserWaypoint> ConvertUserWaypoints(List<IAutoFastroutingWrapperUserWaypoint> userWaypoints)
        {
            var list = new List<IUserWaypoint>();
            if (userWaypoints == null || !userWaypoints.Any())
            {
                return list;
            }

            foreach (var waypoint in userWaypoints)
            {
                // The FIR value is passed for two EPoint constructor arguments. The constant
                // arguments -1, "U" and 0 are the same for every waypoint.
                var userWaypoint = new EUserWaypoint(new EPoint(-1, waypoint.Latitude, waypoint.Longitude, waypoint.FIR, waypoint.FIR, waypoint.Identifier, waypoint.ICAO, waypoint.MagneticVariation, waypoint.Frequency, waypoint.Name), "U", 0);
                list.Add(userWaypoint);
            }

            return list;
        }

        /// <summary>
        /// Each excluded STAR is copied into an AutorouteProcedureIdentifier. The airport,
        /// procedure and enroute point identifiers carry over unchanged.
        /// </summary>
        private List<IProcedureIdentifier> ConvertNoUseStars(List<IAutoFastroutingWrapperProcedureIdentifier> noUseStars)
        {
            var list = new List<IProcedureIdentifier>();
            if (noUseStars == null || !noUseStars.Any())
            {
                return list;
            }

            foreach (var star in noUseStars)
            {
                var procIdentifier = new AutorouteProcedureIdentifier { AirportIdentifier = star.AirportIdentifier, ProcedureIdentifier = star.ProcedureIdentifier, EnroutePointIdentifier = star.EnroutePointIdentifier };
                list.Add(procIdentifier);
            }

            return list;
        }

        /// <summary>
        /// Same mapping as for excluded STARs, applied to the SIDs the route must not use.
        /// </summary>
        private List<IProcedureIdentifier> ConvertNoUseSids(List<IAutoFastroutingWrapperProcedureIdentifier> noUseSids)
        {
            var list = new List<IProcedureIdentifier>();
            if (noUseSids == null || !noUseSids.Any())
            {
                return list;
            }

            foreach (var sid in noUseSids)
            {
                var procIdentifier = new AutorouteProcedureIdentifier { AirportIdentifier = sid.AirportIdentifier, ProcedureIdentifier = sid.ProcedureIdentifier, EnroutePointIdentifier = sid.EnroutePointIdentifier };
                list.Add(procIdentifier);
            }

            return list;
        }

        private Utility.AutoFastrouting.Model.Interface.CalculationMethod ConvertCalculationMethod(WrapperCalculationMethod calculationMethod)
        {
            // Only Random maps to Random. Every other wrapper value, including any added later,
            // becomes City.
            return calculationMethod == WrapperCalculationMethod.Random
                       ? Utility.AutoFastrouting.Model.Interface.CalculationMethod.Random
                       : Utility.AutoFastrouting.Model.Interface.CalculationMethod.City;
        }
        #endregion
        #region Convert StartItem
        /// <summary>
        /// The point id and Type are copied for every start type; the other fields are filled only
        /// for user-defined waypoints.
        /// </summary>
        private IAutorouteStartItem ConvertStartItem(IAutorouteWrapperStartItem startItem)
        {
            // A null start item becomes null for the engine rather than raising an error here.
            if (startItem == null)
            {
                return null;
            }

            var autorouteStartItem = new AutorouteStartItem { PointId = startItem.PointId, Type = ConvertType(startItem.Type) };

            // The check uses the wrapper type, not the converted one. Both mean the same here,
            // because ConvertType maps UserDefinedWaypoint directly.
            if (startItem.Type == AutorouteWrapperStartItemType.UserDefinedWaypoint)
            {
                autorouteStartItem.Identifier = startItem.Identifier;
                autorouteStartItem.FIR = startItem.FIR;
                autorouteStartItem.Latitude = startItem.Latitude;
                autorouteStartItem.Longitude = startItem.Longitude;
                autorouteStartItem.Name = startItem.Name;
            }

            return autorouteStartItem;
        }

        private AutorouteStartItemType ConvertType(AutorouteWrapperStartItemType startItemType)
        {
            // Airport and UserDefinedWaypoint map to the engine enum members of the same names.
            switch (startItemType)
            {
                case AutorouteWrapperStartItemType.Airport:
                    return AutorouteStartItemType.Airport;
                case AutorouteWrapperStartItemType.UserDefinedWaypoint:
                    return AutorouteStartItemType.UserDefinedWaypoint;
            }

            // Any other wrapper type, including one added later, falls back to RouteItem.
            return AutorouteStartItemType.RouteItem;
        }

        #endregion        
        #region Convert EndItem
        private IAutorouteEndItem ConvertEndItem(IAutorouteWrapperEndItem endItem)
        {
            // A null end item becomes null for the engine.
            if (endItem == null)
            {
                return null;
            }

            // Only the target PointId is carried over to the engine's end item.
            var autoRouteEndItem = new AutorouteEndItem { PointId = endItem.PointId };

            return autoRouteEndItem;
        }

        #endregion        
        #region Convert LimitSetting
        private AutorouteLimitSetting ConvertLimitSetting(LimitSetting limitSetting)
        {
            // Normal and Quick map directly.
            switch (limitSetting)
            {
                case LimitSetting.Normal:
                    return AutorouteLimitSetting.Normal;
                case LimitSetting.Quick:
                    return AutorouteLimitSetting.Quick;
            }

            // Every other value, including any added later, is treated as Extensive.
            return AutorouteLimitSetting.Extensive;
        }
        #endregion
        #endregion

        /// <summary>
        /// Signature of the Autoroute_Action event; it receives the engine's action text unchanged.
        /// </summary>
        public delegate void AutoFastroutingActionHandler(string action);

        /// <summary>
        /// Signature of the Autoroute_RouteFound event; it receives the found route already
        /// converted to the wrapper interface.
        /// </summary>
        public delegate void AutoFastroutingRouteFoundHandler(IAutoFastroutingWrapperRoute route);
    }
}
