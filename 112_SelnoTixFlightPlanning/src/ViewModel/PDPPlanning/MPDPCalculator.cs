/*
 * Searches along a flight's route for the position where diverting to an alternate through that
 * position gives a fuel result the fuel comparer reports as equal to the initial route's. Both
 * public entry points first run InitializePdpCalculation, which calculates a baseline for the
 * flight route and builds m_PDPInitialRoute, a list of waypoints with route distances. They then
 * choose a starting candidate and pass it to DoPdpCalculation, which bisects along the route: for
 * each candidate it builds and calculates a route to the alternate, compares fuel, and files the
 * candidate into one of two bound fields. Route calculations are requested from an external
 * calculation manager and awaited by blocking on wait handles. On success the position is written
 * into its route waypoint, converted to a PDPPoint, and the chosen route is kept in PDPRoute.
 */
using SelnoTix.Controller.DataController;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Converters;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.ExtensionMethods;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using Infrastructure;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using Unity;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning
{
    /// <summary>
    /// The instance keeps search state in fields (m_PDPInitialRoute and the two bound positions)
    /// that the calculation methods set and the helpers read, so overlapping calls on one instance
    /// would share that state.
    /// </summary>
    public class MPDPCalculator
    {
        private readonly CFlightDataController m_FlightDataController;
        /// <summary>
        /// Wrapped in a CDelayedAccessor built from the data controller; its Instance is used by
        /// GetPDPComparisonData, the callback handed to every baseline and candidate calculation
        /// request.
        /// </summary>
        private readonly CDelayedAccessor<IFlightCalculator> m_FlightCalculator;
        private INAVDataSet m_NavDataSet;
        /// <summary>
        /// Set by InitializePdpCalculation; FindTempPDPPoint and AddPDPPointToMinMax read this
        /// field directly, so initialization has to succeed before any search step runs.
        /// </summary>
        private PDPPlanning.PDPInitialRoute m_PDPInitialRoute;
        /// <summary>
        /// Bound on the forward side: a candidate whose fuel difference was negative.
        /// AddPDPPointToMinMax swaps it for a candidate with a lower new-route total fuel;
        /// FindTempPDPPoint uses its route distance as the far limit when stepping forward. It is
        /// not reset between calculations in this class.
        /// </summary>
        private PDPPlanning.IntermediateRoutePosition m_MinimumPDPPointOver;
        /// <summary>
        /// Bound on the backward side: a candidate whose fuel difference was zero or positive.
        /// AddPDPPointToMinMax swaps it for a candidate with a higher new-route total fuel;
        /// FindTempPDPPoint uses its route distance as the near limit when stepping back. It is not
        /// reset between calculations in this class.
        /// </summary>
        private PDPPlanning.IntermediateRoutePosition m_MaximumPDPPointUnder;
        /// <summary>
        /// Created once by the factory with m_LogAppender, so the comparer's own output lands in
        /// the same calculation log that PDPCalculationLog returns.
        /// </summary>
        private readonly IPDPFuelComparer m_FuelComparer;
        private readonly IPDPFuelComparerFactory m_FuelComparerFactory;
        /// <summary>
        /// Accumulates text across every calculation on this instance; nothing in this class clears
        /// it.
        /// </summary>
        private readonly ICalculationLogAppender m_LogAppender;

        private readonly PDPRouteFactory m_PDPRouteFactory;
        private readonly PDPPointConverter m_PointConverter;

        private static readonly ASLog s_log = ASLogManager.Instance.GetLogger(typeof(MPDPCalculator));
        /// <summary>
        /// Limit for one DoPdpCalculation run, measured from that run's start and checked once per
        /// loop pass after the fuel comparison, so a slow pass can carry a run past the limit
        /// before it stops.
        /// </summary>
        private static readonly int s_TimeoutSeconds = 120;

        /// <summary>
        /// Drives the fallback to the top-of-descent waypoint: Not means normal bisection, Use
        /// means the next pass jumps to the TOD waypoint's distance, and Ready means the TOD
        /// candidate was taken and the loop treats the fuel as equal so it ends.
        /// </summary>
        private enum UseTODasPDPPointState
        {
            Not,
            Use,
            Ready,
        }
        /// <summary>
        /// Assigned only by GetCalculationResult when a result is produced, so it holds the route
        /// of the last successful calculation.
        /// </summary>
        public EPDPRoute PDPRoute { get; set; }

        /// <summary>
        /// Resolves the log appender and comparer factory from the service locator, then builds the
        /// route factory, point converter and flight calculator. Construction failures of the
        /// factory or converter are logged at debug level, and the ApplicationException thrown in
        /// their place carries only a message.
        /// </summary>
        public MPDPCalculator(CFlightDataController flightDataController,
            CRouteDataController pdpRouteDataController)
        {
            m_LogAppender = ServiceLocator.Services.Resolve<ICalculationLogAppender>();
            m_FuelComparerFactory = ServiceLocator.Services.Resolve<IPDPFuelComparerFactory>();
            m_FuelComparer = m_FuelComparerFactory.CreateFuelComparer(m_LogAppender);

            try
            {
                m_PDPRouteFactory = new PDPRouteFactory(flightDataController.FlightSpec, pdpRouteDataController);
            }
            catch (Exception ex)
            {
                s_log.Debug("Error creating Isolated Aerodrome Route Factory", ex);
                throw new ApplicationException("Error creating Isolated Aerodrome Route Factory");
            }

            // Must be assigned before createFlightCalculator runs, because that method reads this
            // field and returns null while it is unset, which would make the constructor throw.
            m_FlightDataController = flightDataController;

            try
            {
                m_PointConverter = new PDPPointConverter(flightDataController.FlightSpec);
            }
            catch (Exception ex)
            {
                s_log.Debug("Error creating PNR Point Converter", ex);
                throw new ApplicationException("Error creating PNR Point Converter");
            }

            s_log.Debug("Creating flight calculator");

            IFlightCalculator calculator = createFlightCalculator();
            if (calculator == null)
            {
                throw new ApplicationException("Error creating PDP Flight Calculator");
            }

            s_log.Debug("Setting flight calculator instance");

            // The accessor is created from the data controller and then given the calculator built
            // above; later code reaches the calculator only through Instance.
            m_FlightCalculator = new CDelayedAccessor<IFlightCalculator>(m_FlightDataController);
            m_FlightCalculator.SetInstance(calculator);
        }
        /// <summary>
        /// Returns everything appended so far by this calculator and its comparer, or an empty
        /// string when there is no appender.
        /// </summary>
        public string PDPCalculationLog
        {
            get
            {
                if (m_LogAppender == null)
                {
                    return string.Empty;
                }

                return m_LogAppender.ToString();
            }
        }

        /// <summary>
        /// Asks the singleton factory for the BEST calculator type for the current flight
        /// specification; returns null when the controller or specification is missing, which the
        /// constructor turns into an exception.
        /// </summary>
        private IFlightCalculator createFlightCalculator()
        {
            if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
            {
                return null;
            }

            EFlightSpecification flightSpec = m_FlightDataController.FlightSpec;

            return MFlightCalculatorFactory.Instance.CreateCalculator(FlightCalculatorType.BEST, flightSpec);
        }

        /// <summary>
        /// Full calculation: initialize, pick the better of the two starting candidates at 50% and
        /// 75% of the route, then iterate with DoPdpCalculation unless that starting candidate
        /// already balances. Failures from any stage are returned as they are; an exception during
        /// the final conversion becomes a generic failed result.
        /// </summary>
        public PdpCalculationResult CalculatePDPPoint()
        {
            m_LogAppender.AppendLine("Start calculation");

            var pdpCalculationResult = InitializePdpCalculation();
            if (pdpCalculationResult == null || pdpCalculationResult.Status == PdpCalculationStatus.Failed)
            {
                return pdpCalculationResult;
            }

            var flightSpec = m_FlightDataController.FlightSpec;

            // Find best initial PNR Point
            m_LogAppender.AppendLine("***************************************************");
            m_LogAppender.AppendLine("Finding initial PNR Point");

            var findInitialPDPPointResult = FindBestInitialPDPPoint(flightSpec, m_PDPInitialRoute);
            if (findInitialPDPPointResult.Status == FindInitialPdpPointStatus.Failed)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = findInitialPDPPointResult.ErrorString };
            }

            var pdpPoint = findInitialPDPPointResult.PDPPoint;
            IntermediatePdpCalculationResult calculationResult = null;
            // When the better starting candidate already balances, its route is used directly and
            // no iteration is run.
            if (findInitialPDPPointResult.CompareResult.FuelValuesAreEqual)
            {
                calculationResult = new IntermediatePdpCalculationResult
                {
                    PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Success },
                    RoutePosition = pdpPoint,
                    Route = findInitialPDPPointResult.PDPRoute as EPDPRoute
                };
            }
            else
            {
                // newRoute starts as null here and is filled by the loop; if the loop ends before
                // it builds a route, GetCalculationResult reports the missing route as a failure.
                calculationResult = DoPdpCalculation(flightSpec, m_PDPInitialRoute, pdpPoint, findInitialPDPPointResult.CompareResult, null);
            }

            if (calculationResult.PdpCalculationResult.TimeOutOccurred)
            {
                return calculationResult.PdpCalculationResult;
            }

            if (calculationResult.PdpCalculationResult.Status == PdpCalculationStatus.Failed)
            {
                return calculationResult.PdpCalculationResult;
            }

            // Convert to PNR Point
            try
            {
                // On success the intermediate ErrorString may carry the top-of-descent note from
                // DoPdpCalculation, so it is passed on into the final result.
                pdpCalculationResult = GetCalculationResult(flightSpec, calculationResult.RoutePosition, calculationResult.Route, calculationResult.PdpCalculationResult.ErrorString);
            }
            catch (Exception ex)
            {
                s_log.DebugFormat("An unknown error occurred during PDP calculation. {0}", ex);
                pdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "An unknown error occurred during PDP calculation." };
            }

            return pdpCalculationResult;
        }

        /// <summary>
        /// Recalculation starting from the PDPPoint and PDPRoute already stored on the flight
        /// specification: the stored route is merged with the fresh initial route, calculated once,
        /// and the stored point becomes the first candidate for DoPdpCalculation, without the
        /// 50%/75% search.
        /// </summary>
        public PdpCalculationResult ReCalculatePDPPoint()
        {
            m_LogAppender.AppendLine("Start re-calculation");

            var pdpCalculationResult = InitializePdpCalculation();
            if (pdpCalculationResult == null || pdpCalculationResult.Status == PdpCalculationStatus.Failed)
            {
                return pdpCalculationResult;
            }

            var flightSpec = m_FlightDataController.FlightSpec;
            EFlightRoute flightRoute = flightSpec.FlightRoute;

            // Find the best initial PNR Point
            m_LogAppender.AppendLine("***************************************************");
            m_LogAppender.AppendLine("Finding initial PNR Point");

            // A stored PDPPoint is required; without one there is no starting position for the
            // recalculation.
            if (flightSpec.PDPPoint == null)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error recalculating PNR Point. Initial PDPPoint is missing." };
            }

            PDPPoint pdpPoint = flightSpec.PDPPoint;

            var oldPdpRoute = flightSpec.PDPRoute;
            // Combines the freshly built initial route with the previous PDP route at the stored
            // point; a null result fails the recalculation.
            var newRoute = m_PDPRouteFactory.MergeInitialRouteWithPdpRoute(flightSpec, m_PDPInitialRoute, oldPdpRoute, pdpPoint);
            if (newRoute == null)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error recalculating PNR Point. Initial PDPRoute is missing or not of type: 'EFlightRoute'." };
            }

            m_LogAppender.AppendFormat("Calculating PDP for route: {0}-{1} - ATC route: {2}{3}",
                    newRoute.DepartureAirport.Airport.Identifier, newRoute.DestinationAirport.Airport.Identifier, newRoute.ATCRoute, Environment.NewLine);

            if (!CalculatePDPPointCandidates(flightSpec, new List<EFlightRoute> { newRoute }))
            {
                string errorStr = "Error calculating PNR Point. Error calculating new flight route.";
                m_LogAppender.AppendFormat("{0}{1}", errorStr, Environment.NewLine);
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = errorStr };
            }

            m_LogAppender.AppendLine("Isolated Aerodrome Route calculated");

            // Create intermediate PDP Point
            var initialPdpRouteWaypoint = m_PDPInitialRoute.FindWaypoint(pdpPoint);
            var initialPdpPoint = FindIntermediatePositionFromWaypoint(m_PDPInitialRoute, initialPdpRouteWaypoint.Waypoint);
            var calculatedDistance = initialPdpRouteWaypoint.Waypoint.Position.CalculateDistance(pdpPoint.Position);
            initialPdpPoint.AdditionalMiles = calculatedDistance;
            m_LogAppender.AppendLine(string.Format("Route distance to initial PNR Point: {0} NM", initialPdpRouteWaypoint.DistanceToWaypoint + initialPdpPoint.AdditionalMiles));

            initialPdpPoint.CompareValue = CompareRouteFuelValues(flightRoute, newRoute);

            initialPdpPoint.CompareValue = CompareRouteFuelValues(flightRoute, newRoute);
            // RouteDistanceToPosition is not assigned above; when it is zero AddPDPPointToMinMax
            // fills it from the waypoint distance plus AdditionalMiles, and FindTempPDPPoint
            // relies on it for the next step.
            AddPDPPointToMinMax(initialPdpPoint);

            // The merged route is passed in so the result still carries a route when the loop
            // produces no newer one.
            var intermediateCalculationResult = DoPdpCalculation(flightSpec, m_PDPInitialRoute, initialPdpPoint, initialPdpPoint.CompareValue, newRoute);
            if (intermediateCalculationResult.PdpCalculationResult.TimeOutOccurred)
            {
                return intermediateCalculationResult.PdpCalculationResult;
            }

            if (intermediateCalculationResult.PdpCalculationResult.Status == PdpCalculationStatus.Failed)
            {
                return intermediateCalculationResult.PdpCalculationResult;
            }

            // Convert to PNR Point
            try
            {
                pdpCalculationResult = GetCalculationResult(flightSpec, intermediateCalculationResult.RoutePosition, intermediateCalculationResult.Route, intermediateCalculationResult.PdpCalculationResult.ErrorString);
            }
            catch (Exception ex)
            {
                s_log.DebugFormat("An unknown error occurred during PDP calculation. {0}", ex);
                pdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "An unknown error occurred during PDP calculation." };
            }

            return pdpCalculationResult;
        }

        /// <summary>
        /// Shared first step of both entry points. A successful run returns InProgress rather than
        /// Success, so callers check only for Failed. It calculates the baseline for the flight
        /// route and replaces m_PDPInitialRoute; the bound fields are left as they are.
        /// </summary>
        public PdpCalculationResult InitializePdpCalculation()
        {
            if (m_FlightDataController == null || m_FlightDataController.FlightSpec == null)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. FlightDataController or FlightSpecification not initialized (null)." };
            }

            EFlightSpecification flightSpec = m_FlightDataController.FlightSpec;

            var route = flightSpec.FlightRoute;
            if (route == null)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. Initial flight route is missing or not of type: 'EFlightRoute'." };
            }

            m_LogAppender.AppendFormat("Calculating PDP for route: {0}-{1} - ATC route: {2}{3}",
                route.DepartureAirport.Airport.Identifier, route.DestinationAirport.Airport.Identifier, route.ATCRoute, Environment.NewLine);

            // Blocks until the calculation manager's callback runs; the result is false only when
            // that callback reported an exception.
            var calculationResult = CalculatePDPBaseline(flightSpec, route);

            m_LogAppender.AppendLine("Initial route calculated");

            if (!calculationResult)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. Error calculating initial flight route." };
            }

            // Create initial PDP route
            try
            {
                // Builds the waypoint list with accumulated distances that all distance lookups
                // use; any exception becomes a failed result, with the detail sent to the debug
                // log.
                m_PDPInitialRoute = m_PDPRouteFactory.CreatePDPInitialRoute(route);
            }
            catch (Exception ex)
            {
                string errorMessage = "Error calculating PNR Point. Error getting route waypoints for initial flight route.";
                ASLogManager.Instance.GetLogger(typeof(MPDPCalculator)).Debug(errorMessage + Environment.NewLine + ex.ToString());
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = errorMessage };
            }

            return new PdpCalculationResult { Status = PdpCalculationStatus.InProgress };
        }

        /// <summary>
        /// Converts the found position into a PDPPoint. The formatted position and coordinates are
        /// written into the candidate's route waypoint object itself before conversion. Null
        /// position or null route gives a failed result; on success PDPRoute is set to the route.
        /// </summary>
        private PdpCalculationResult GetCalculationResult(EFlightSpecification flightSpec, IntermediateRoutePosition calculatedRoutePosition, EPDPRoute route, string errorString)
        {
            if (calculatedRoutePosition == null)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. Calculated route position is missing (null)" };
            }

            if (route == null)
            {
                return new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. Calculated route is missing (null)" };
            }

            m_LogAppender.AppendLine("PNR Point found. Converting to type PNR Point");

            IMainlogWaypoint pdpRoutePoint = calculatedRoutePosition.RoutePoint;
            ICoordinate pdpCoordinate = calculatedRoutePosition.Position;

            // Coordinates use the invariant culture so the decimal separator does not depend on
            // the machine locale.
            pdpRoutePoint.WaypointId = pdpCoordinate.FormatPosition();
            pdpRoutePoint.Latitude = pdpCoordinate.Latitude.ToString(CultureInfo.InvariantCulture);
            pdpRoutePoint.Longitude = pdpCoordinate.Longitude.ToString(CultureInfo.InvariantCulture);
            PDPPoint pdpPoint = m_PointConverter.ConvertToPDPPoint(pdpRoutePoint);

            // A converted flight level of 0 is replaced with the flight specification's flight
            // level.
            if (pdpPoint.Flightlevel == 0)
            {
                pdpPoint.Flightlevel = flightSpec.Flightlevel;
            }

            this.PDPRoute = route;

            return new PdpCalculationResult { Status = PdpCalculationStatus.Success, PDPPoint = pdpPoint, ErrorString = errorString };
        }

        /// <summary>
        /// Bisection loop: each pass picks a new candidate from the last one and its comparison,
        /// builds and calculates the route to the alternate through it, compares fuel and updates
        /// the bounds. It ends on equal fuel, timeout, the external stop flag, or a candidate with
        /// negative AdditionalMiles; errors return Failed immediately. A success needs a candidate
        /// with both NextPoint and Position.
        /// </summary>
        internal IntermediatePdpCalculationResult DoPdpCalculation(EFlightSpecification flightSpec, PDPInitialRoute initialRoute, IntermediateRoutePosition initialPdpRoutePosition, 
            IComparePdpRouteValuesResult compareResult, EPDPRoute newRoute)
        {
            DateTime calculationStart = DateTime.UtcNow;
            int loopCount = 0;
            IntermediateRoutePosition tempPdpPoint = initialPdpRoutePosition;
            bool isCalculationTimedout = false;
            UseTODasPDPPointState useTODasPDPPointState = UseTODasPDPPointState.Not;
            bool fuelValuesAreEqual = compareResult.FuelValuesAreEqual;
            // Read once before the loop so a stop already requested skips the loop and ends as a
            // stopped failure.
            bool isCalculationStopped = flightSpec.NeedPDPPlanningCalculationStopped;

            // Continue to find new PDP Point until compare result is zero
            // Or until the calculation times out
            while (!fuelValuesAreEqual && !isCalculationTimedout && !isCalculationStopped)
            {
                // Find new temp PNR Point
                m_LogAppender.AppendLine("***************************************************");
                m_LogAppender.AppendLine("Finding a new temp PNR Point from the old PNR Point");
                try
                {
                    // Normal step: FindTempPDPPoint moves backward or forward from the previous
                    // candidate depending on the sign of the last fuel difference.
                    if (useTODasPDPPointState == UseTODasPDPPointState.Not)
                    {
                        tempPdpPoint = FindTempPDPPoint(initialRoute, tempPdpPoint, compareResult);
                    }
                    else
                    {
                        // try to us TOD as pdp point and break the loop
                        // Check the TOD of the route is valid
                        var todWaypoint = initialRoute.GetTODWaypoint();

                        double todDistance = 0;
                        if (!string.IsNullOrEmpty(todWaypoint.AccumulatedDistance))
                        {
                            todDistance = todWaypoint.AccumulatedDistance.ParsePPSDouble(0);
                        }

                        if (todDistance > 0)
                        {
                            // The TOD candidate gets its route distance set here, and the state
                            // moves to Ready so this pass becomes the last one.
                            tempPdpPoint = FindIntermediatePositionOnInitialRouteFromDistance(initialRoute, todDistance);
                            tempPdpPoint.RouteDistanceToPosition = initialRoute.GetRouteDistanceToWaypoint(tempPdpPoint.RoutePoint) + tempPdpPoint.AdditionalMiles;
                            useTODasPDPPointState = UseTODasPDPPointState.Ready;
                        }
                    }
                }
                catch (Exception exception)
                {
                    m_LogAppender.AppendLine("Error finding new temp PNR Point");
                    s_log.DebugFormat("Error calculating PNR Point. Error finding next/previous intermediate PNR Point. ", exception);
                    return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. Error finding next intermediate PNR Point" } };
                }

                if (tempPdpPoint != null && tempPdpPoint.Position != null)
                {
                    m_LogAppender.AppendLine(string.Format("Distance from Temp PNR Point to destination: {0} NM",
                        tempPdpPoint.Position.CalculateDistance(initialRoute.Route.DestinationAirport.Airport.Position)));
                }

                if (tempPdpPoint.RoutePoint == null)
                {
                    m_LogAppender.AppendLine("Route point missing when trying to find intermediate route point. An error has occurred in the calculation.");
                    return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. Route point missing when calculating intermediate route point " } };
                }

                // A negative AdditionalMiles ends the loop at once; the checks after the loop then
                // decide the outcome with this candidate and the route from the previous pass.
                if (tempPdpPoint.AdditionalMiles < 0)
                {
                    m_LogAppender.AppendFormat("New temp PNR Point found: {0} (RoutePoint: {1} + additional miles: {2}){3}",
                        "Additional miles is less than 0 - position can't be found", tempPdpPoint.RoutePoint.WaypointId, tempPdpPoint.AdditionalMiles, Environment.NewLine);
                    break;
                }

                m_LogAppender.AppendFormat("New temp PNR Point found: {0} (RoutePoint: {1} + additional miles: {2}){3}", tempPdpPoint.Position, tempPdpPoint.RoutePoint.WaypointId, tempPdpPoint.AdditionalMiles, Environment.NewLine);

                // Find candidate route
                m_LogAppender.AppendLine("Creating route to alternate via new temp PNR Point");
                // Each candidate gets a fresh route to the alternate that leaves the initial route
                // at the candidate's position.
                newRoute = m_PDPRouteFactory.CreateRouteToAlternate(flightSpec, initialRoute, tempPdpPoint);
                m_LogAppender.AppendFormat("Route to new temp PNR Point created: {0}-{1} - ATC route: {2}, calculating...{3}",
                newRoute.DepartureAirport.Airport.Identifier, newRoute.DestinationAirport.Airport.Identifier, newRoute.GetOriginalATCRoute(), Environment.NewLine);

                if (!CalculatePDPPointCandidates(flightSpec, new List<EFlightRoute> { newRoute }))
                {
                    return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Error calculating PNR Point. Error calculating new flight route." } };
                }

                m_LogAppender.AppendLine("New route calculated");

                // Calculate the difference
                m_LogAppender.AppendLine("***************************************************");
                m_LogAppender.AppendLine("Compare fuel values for initial route and new route");
                // Every candidate is compared against the initial route's fuel, not against the
                // previous candidate's route.
                compareResult = CompareRouteFuelValues(initialRoute.Route, newRoute);
                tempPdpPoint.CompareValue = compareResult;

                // Filing the candidate here keeps the bounds current before FindTempPDPPoint uses
                // them in the next pass.
                AddPDPPointToMinMax(tempPdpPoint);

                m_LogAppender.AppendFormat("Fuel values for initial route and new route compared. {0}{1}", compareResult.ToString(), Environment.NewLine);

                // Checked after the comparison, so a pass that crosses the limit still completes
                // its comparison before the loop exits.
                isCalculationTimedout = (DateTime.UtcNow - calculationStart).TotalSeconds > s_TimeoutSeconds;

                var distanceToDestination = tempPdpPoint.Position.CalculateDistance(initialRoute.Route.DestinationAirport.Airport.Position);

                // Once a candidate lies within 20 NM of the destination (straight line), the next
                // pass tries the top-of-descent waypoint instead of another bisection step.
                if (useTODasPDPPointState == UseTODasPDPPointState.Not && distanceToDestination < 20)
                {
                    useTODasPDPPointState = UseTODasPDPPointState.Use;
                }

                // Check if temp PDP Point is too close to destination
                if (useTODasPDPPointState == UseTODasPDPPointState.Not && distanceToDestination < 20)
                {
                    m_LogAppender.AppendLine("PNR Point not found - temporary PNR Point is too close to destination");
                    return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "PNR Point not found - temporary PNR Point is too close to destination - non-realistic scenario" } };
                }

                // LRP-149 if cant find anything force it to find something
                loopCount += 1;
                // From the sixth candidate on, SetBuffer(100) is applied to each comparison before
                // FuelValuesAreEqual is read.
                if (loopCount > 5)
                {
                    compareResult.SetBuffer(100);
                }

                // Compare fuel
                fuelValuesAreEqual = compareResult.FuelValuesAreEqual;
                // A TOD candidate ends the search as though the fuel values were equal, whatever
                // the comparison said.
                if (useTODasPDPPointState == UseTODasPDPPointState.Ready)
                {
                    fuelValuesAreEqual = true;
                }

                // Re-read each pass so a stop requested elsewhere during the search ends it after
                // the current pass.
                isCalculationStopped = flightSpec.NeedPDPPlanningCalculationStopped;
            }

            if (isCalculationStopped)
            {
                // The flag is cleared here so the next calculation is not stopped straight away.
                flightSpec.NeedPDPPlanningCalculationStopped = false;
                return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Stopped PDP calculation - Aircraft, Cruise Profile or Destination Route changed" } };
            }

            if (isCalculationTimedout)
            {
                return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "Timeout during PDP calculation - No point found" } };
            }

            // NextPoint is null for a candidate on or past the last route waypoint, so such a
            // candidate never becomes a successful result.
            if (tempPdpPoint.NextPoint == null)
            {
                m_LogAppender.AppendLine("PNR Point not found - NextPoint is null");
                return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "PNR Point not found - NextPoint is null - Possibly a non-realistic scenario" } };
            }

            if (tempPdpPoint.Position == null)
            {
                return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Failed, ErrorString = "PNR Point not found - Position is null" } };
            }

            string str = string.Empty;
            // A TOD result is still reported as Success; the note explaining the fallback travels
            // in ErrorString.
            if (useTODasPDPPointState == UseTODasPDPPointState.Ready)
            {
                str = "PNR Point not found - temporary PNR Point is too close to destination - non-realistic scenario - use TOD as decision point";
            }

            return new IntermediatePdpCalculationResult { PdpCalculationResult = new PdpCalculationResult { Status = PdpCalculationStatus.Success, ErrorString = str }, RoutePosition = tempPdpPoint, Route = newRoute };
        }

        private IComparePdpRouteValuesResult CompareRouteFuelValues(EFlightRoute initialRoute, EFlightRoute newRoute)
        {
            return m_FuelComparer.CompareRouteFuelValues(initialRoute, newRoute);
        }

        /// <summary>
        /// Builds a route to the alternate through each of the two starting candidates, calculates
        /// both together, compares each against the initial route and files both into the bounds.
        /// The candidate with the smaller absolute difference in pounds wins; ties go to the first.
        /// Example: −300 lb at 50% and +120 lb at 75% selects the 75% point.
        /// </summary>
        private FindInitialPDPPointResult FindBestInitialPDPPoint(EFlightSpecification flightSpec, PDPInitialRoute initialRoute)
        {
            try
            {
                var initialPDPPoints = FindInitialPDPPoints(initialRoute);
                if (initialPDPPoints == null || !initialPDPPoints.Any())
                {
                    return new FindInitialPDPPointResult { Status = FindInitialPdpPointStatus.Failed, ErrorString = "Error calculating PNR Point. Initial PNR Points not found." };
                }

                m_LogAppender.AppendLine("Initial PNR Points found");

                // Find routes (via initial PDP Points)
                List<EFlightRoute> initialRoutes = new List<EFlightRoute>();

                foreach (var initialPoint in initialPDPPoints)
                {
                    m_LogAppender.AppendFormat("Initial PNR Point found: {0} (RoutePoint: {1} + additional miles: {2}){3}",
                        initialPoint.Position, initialPoint.RoutePoint.WaypointId, initialPoint.AdditionalMiles, Environment.NewLine);

                    // Create initial route (via initial PNR Point)
                    m_LogAppender.AppendLine("Creating route to alternate via initial PNR Point");
                    EPDPRoute newRoute = m_PDPRouteFactory.CreateRouteToAlternate(flightSpec, initialRoute, initialPoint);
                    if (newRoute == null)
                    {
                        return new FindInitialPDPPointResult { Status = FindInitialPdpPointStatus.Failed, ErrorString = "Initial new route via initial PNR Point could not be created." };
                    }

                    m_LogAppender.AppendFormat("Route via initial PNR Point created: {0}-{1} - ATC route: {2}, calculating...{3}",
                        newRoute.DepartureAirport.Airport.Identifier, newRoute.DestinationAirport.Airport.Identifier, newRoute.GetOriginalATCRouteWithoutSIDSTAR(), Environment.NewLine);

                    initialRoutes.Add(newRoute);
                }

                bool result = CalculatePDPPointCandidates(flightSpec, initialRoutes);

                m_LogAppender.AppendLine("New routes calculated");

                if (!result)
                {
                    return new FindInitialPDPPointResult { Status = FindInitialPdpPointStatus.Failed, ErrorString = "Error calculating PNR Point. Error calculating new flight route." };
                }

                // Compare value
                m_LogAppender.AppendLine("Compare fuel values for initial route and new routes");

                // Indexing 0 and 1 relies on FindInitialPDPPoints, which returns a list of exactly
                // two positions.
                var routeVia1 = new ComparePdpRouteValuesRequest { PdpPoint = initialPDPPoints[0], PdpRoute = initialRoutes[0] };
                var routeVia2 = new ComparePdpRouteValuesRequest { PdpPoint = initialPDPPoints[1], PdpRoute = initialRoutes[1] };

                routeVia1.Result = CompareRouteFuelValues(initialRoute.Route, routeVia1.PdpRoute);
                routeVia1.PdpPoint.CompareValue = routeVia1.Result;
                AddPDPPointToMinMax(routeVia1.PdpPoint);
                m_LogAppender.AppendFormat("Fuel values for initial route and new route via {0} - additional miles: {1} compared. {2}{3}",
                        routeVia1.PdpPoint.RoutePoint.WaypointId, routeVia1.PdpPoint.AdditionalMiles, routeVia1.Result.ToString(), Environment.NewLine);

                routeVia2.Result = CompareRouteFuelValues(initialRoute.Route, routeVia2.PdpRoute);
                routeVia2.PdpPoint.CompareValue = routeVia2.Result;
                AddPDPPointToMinMax(routeVia2.PdpPoint);
                m_LogAppender.AppendFormat("Fuel values for initial route and new route via {0} - additional miles: {1} compared. {2}{3}",
                        routeVia2.PdpPoint.RoutePoint.WaypointId, routeVia2.PdpPoint.AdditionalMiles, routeVia2.Result.ToString(), Environment.NewLine);

                m_LogAppender.AppendLine("Comparing the two initial results");

                // The comparison is strict, so equal magnitudes fall through to the 50% candidate
                // below.
                if (Math.Abs(routeVia2.Result.Difference.In(new Pound())) < Math.Abs(routeVia1.Result.Difference.In(new Pound())))
                {
                    m_LogAppender.AppendFormat("Comparevalue 2 (difference between {0} and initial route) is smallest. Continue calculations with point {1} - additional miles{2}{3}",
                        routeVia2.PdpRoute.ATCRoute, routeVia2.PdpPoint.RoutePoint.WaypointId, routeVia2.PdpPoint.AdditionalMiles, Environment.NewLine);

                    return new FindInitialPDPPointResult { PDPPoint = routeVia2.PdpPoint, CompareResult = routeVia2.Result, PDPRoute = routeVia2.PdpRoute, Status = FindInitialPdpPointStatus.Success };
                }

                m_LogAppender.AppendFormat("Comparevalue 1 (difference between {0} and initial route) is smallest. Continue calculations with point {1} - additional miles{2}{3}",
                        routeVia1.PdpRoute.ATCRoute, routeVia1.PdpPoint.RoutePoint.WaypointId, routeVia1.PdpPoint.AdditionalMiles, Environment.NewLine);

                return new FindInitialPDPPointResult { PDPPoint = routeVia1.PdpPoint, CompareResult = routeVia1.Result, PDPRoute = routeVia1.PdpRoute, Status = FindInitialPdpPointStatus.Success };
            }
            catch (Exception exception)
            {
                // The exception text is framed by line breaks, using placeholder 1 twice for the
                // newline.
                m_LogAppender.AppendFormat("Error finding the best initial PNR Point. {1}{0}{1}", exception.ToString(), Environment.NewLine);
                return new FindInitialPDPPointResult { Status = FindInitialPdpPointStatus.Failed, ErrorString = "Error finding the best initial PNR Point" };
            }
        }

        /// <summary>
        /// Two starting positions at half and three quarters of the route distance. Example: an 800
        /// NM route gives positions at 400 NM and 600 NM.
        /// </summary>
        private List<IntermediateRoutePosition> FindInitialPDPPoints(PDPInitialRoute initialRoute)
        {
            var totalDistance = initialRoute.CalculateRoutedistance();
            var mid = totalDistance * 0.5;
            var startAlternate = totalDistance * 0.75;

            return new List<IntermediateRoutePosition>
            {
                // midway
                FindIntermediatePositionOnInitialRouteFromDistance(initialRoute, mid),

                // 75% point
                FindIntermediatePositionOnInitialRouteFromDistance(initialRoute, startAlternate)
            };
        }

        /// <summary>
        /// Finds the waypoint by WaypointId (first match) and pairs it with the following waypoint
        /// as NextPoint. If the waypoint is the last one, or no match is found and index runs to
        /// the end, NextPoint is null. AdditionalMiles starts at 0.
        /// </summary>
        private IntermediateRoutePosition FindIntermediatePositionFromWaypoint(PDPInitialRoute initialRoute, IMainlogWaypoint waypoint)
        {
            var index = 0;
            var initialRouteWaypoints = initialRoute.GetWaypoints();
            foreach (var w in initialRouteWaypoints)
            {
                if (w.Waypoint.WaypointId == waypoint.WaypointId)
                {
                    break;
                }

                index += 1;
            }

            if (index + 1 >= initialRouteWaypoints.Count)
            {
                return new IntermediateRoutePosition { Route = initialRoute.Route, RoutePoint = waypoint, NextPoint = null, AdditionalMiles = 0 };
            }

            var potentialNextWaypoint = initialRouteWaypoints[index + 1];

            return new IntermediateRoutePosition { Route = initialRoute.Route, RoutePoint = waypoint, NextPoint = potentialNextWaypoint.Waypoint, AdditionalMiles = 0 };
        }

        /// <summary>
        /// Maps a route distance to the waypoint before it plus remaining miles. The next waypoint
        /// is the first with a route distance greater than the given distance; the previous is the
        /// last waypoint with a lower Index. Example: waypoints at 0, 120, 250 and 400 NM with
        /// distance 300 give waypoint 250, next 400, AdditionalMiles 50. Invalid distances throw.
        /// </summary>
        private IntermediateRoutePosition FindIntermediatePositionOnInitialRouteFromDistance(PDPInitialRoute initialRoute, double distance)
        {
            var waypoints = initialRoute.GetWaypoints();

            if (waypoints == null || !waypoints.Any())
            {
                throw new Exception("InitialRouteWaypoints is missing (null)");
            }

            // find next waypoint along route
            var nextRouteWaypoint = waypoints.FirstOrDefault(w => w.DistanceToWaypoint > distance);

            // No waypoint lies beyond the distance: it must still fit within the last waypoint's
            // distance plus the straight line to the destination airport, and the result has the
            // last waypoint with NextPoint null.
            if (nextRouteWaypoint == null)
            {
                var lastWaypoint = waypoints.Last();
                var totalDistanceToDestination = waypoints.Last().DistanceToWaypoint +
                                                 lastWaypoint.Waypoint.Position.CalculateDistance(
                                                     initialRoute.Route.DestinationAirport.Airport.Position);
                if (distance > totalDistanceToDestination)
                {
                    throw new Exception("Distance is longer than total route distance");
                }

                // After last waypoint - use last waypoint as route point
                return new IntermediateRoutePosition
                {
                    Route = initialRoute.Route,
                    RoutePoint = lastWaypoint.Waypoint,
                    NextPoint = null,
                    AdditionalMiles = distance - lastWaypoint.DistanceToWaypoint
                };
            }

            // Reached only when some waypoint lies beyond the distance; a distance before the
            // first waypoint, for example 3 NM when the first is at 5 NM, throws.
            if (waypoints.First().DistanceToWaypoint > distance)
            {
                throw new Exception("Distance to first waypoint is larger than the given distance");
            }

            var previousRouteWaypoint = waypoints.LastOrDefault(w => w.Waypoint.Index < nextRouteWaypoint.Waypoint.Index);

            if (previousRouteWaypoint == null)
            {
                throw new Exception("Previous route waypoint not found");
            }

            // find previous waypoint + actual distance
            var routePoint = previousRouteWaypoint.Waypoint;
            double distanceToPoint = previousRouteWaypoint.DistanceToWaypoint;
            if (distanceToPoint > distance)
            {
                throw new Exception("Distance is less than distance to waypoint");
            }

            // find miles from route position to actual distance
            double additionalMiles = distance - distanceToPoint;

            return new IntermediateRoutePosition { Route = initialRoute.Route, RoutePoint = routePoint, NextPoint = nextRouteWaypoint.Waypoint, AdditionalMiles = additionalMiles };
        }

        /// <summary>
        /// One bisection step using RouteDistanceToPosition of the previous candidate. A negative
        /// difference steps back toward the backward bound, or halves the distance when there is
        /// none; otherwise it steps forward halfway toward the forward bound or the destination.
        /// Steps under 2 NM drop the bound in use so the next step uses the wider range.
        /// </summary>
        private IntermediateRoutePosition FindTempPDPPoint(PDPInitialRoute initialRoute, IntermediateRoutePosition previousPdpPoint, IComparePdpRouteValuesResult compareResult)
        {
            var fuelValue = compareResult.Difference;

            double distance = 0;
            var totalRouteDistance = previousPdpPoint.RouteDistanceToPosition;
            IntermediateRoutePosition pdpPoint = null;

            if (fuelValue.In(new Pound()) < 0)
            {
                m_LogAppender.AppendLine("***************************************************");
                m_LogAppender.AppendLine("Initial fuel value is less than new fuel value - finding previous point");
                if (m_MaximumPDPPointUnder == null)
                {
                    // Divide by 2
                    distance = totalRouteDistance / 2;
                    AddPDPPointToMinMax(previousPdpPoint);
                }
                else
                {
                    // Take maximum and maximum set point
                    double distanceMaximumSetPoint = initialRoute.GetRouteDistanceToWaypoint(m_MaximumPDPPointUnder.RoutePoint) + m_MaximumPDPPointUnder.AdditionalMiles;
                    if (distanceMaximumSetPoint > totalRouteDistance)
                    {
                        throw new Exception("Error finding temp PNR Point (previous). Distance to last point is greater than route distance");
                    }

                    var pointDistance = (totalRouteDistance - distanceMaximumSetPoint) / 2;

                    // Below a 2 NM step the bound is cleared, so the next backward step falls back
                    // to halving from the current candidate.
                    if (pointDistance < 2)
                    {
                        m_MaximumPDPPointUnder = null;
                    }

                    distance = distanceMaximumSetPoint + pointDistance;
                }

                // Get intermediate position
                pdpPoint = FindIntermediatePositionOnInitialRouteFromDistance(initialRoute, distance);
                pdpPoint.RouteDistanceToPosition = initialRoute.GetRouteDistanceToWaypoint(pdpPoint.RoutePoint) + pdpPoint.AdditionalMiles;
            }
            else
            {
                m_LogAppender.AppendLine("***************************************************");
                m_LogAppender.AppendLine("Initial fuel value is greater than new fuel value - finding next point");
                // Reads m_PDPInitialRoute rather than the parameter; both callers pass that same
                // field. The destination distance is the last waypoint's route distance plus the
                // straight line to the airport.
                var lastWaypoint = m_PDPInitialRoute.GetLastRouteWaypoint();
                var totalDistanceToDestination = lastWaypoint.DistanceToWaypoint +
                                                 lastWaypoint.Waypoint.Position.CalculateDistance(initialRoute.Route.DestinationAirport.Airport.Position);
                // No forward bound yet: go halfway to the destination. Example: current 400 NM and
                // destination 800 NM give 600 NM; a current distance past the destination throws.
                if (m_MinimumPDPPointOver == null)
                {
                    if (totalDistanceToDestination < totalRouteDistance)
                    {
                        throw new Exception("Error finding temp PNR Point. Route distance to previous point is larger than route distance to destination");
                    }

                    var pointDistance = (totalDistanceToDestination - totalRouteDistance) / 2;

                    if (pointDistance < 2)
                    {
                        m_MinimumPDPPointOver = null;//LRP-145
                    }

                    distance = totalRouteDistance + pointDistance;
                }
                else
                {
                    // With a forward bound at 500 NM and the current candidate at 400 NM, the next
                    // candidate is 450 NM; a step under 2 NM clears the bound after use.
                    var minDistance = m_MinimumPDPPointOver.RouteDistanceToPosition;

                    // If the stored bound lies behind the current candidate, the bound is dropped
                    // and the step forward goes halfway to the destination.
                    if (minDistance < totalRouteDistance)
                    {
                        m_MinimumPDPPointOver = null;
                        distance = totalRouteDistance + (totalDistanceToDestination - totalRouteDistance) / 2;
                    }
                    else
                    {
                        var pointDistance = (minDistance - totalRouteDistance) / 2;
                        if (pointDistance < 2)
                        {
                            m_MinimumPDPPointOver = null; // LRP-145
                        }

                        distance = totalRouteDistance + pointDistance;
                    }
                }

                // Get intermediate position
                pdpPoint = FindIntermediatePositionOnInitialRouteFromDistance(initialRoute, distance);
                pdpPoint.RouteDistanceToPosition = initialRoute.GetRouteDistanceToWaypoint(pdpPoint.RoutePoint) + pdpPoint.AdditionalMiles;
            }

            m_LogAppender.AppendFormat("Found route point a route distance: {0}{1}", pdpPoint.RouteDistanceToPosition, Environment.NewLine);

            return pdpPoint;
        }

        /// <summary>
        /// Files a compared candidate as a bound. Negative differences go to m_MinimumPDPPointOver,
        /// replacing it when the new candidate's new-route total fuel is lower; zero or positive
        /// differences go to m_MaximumPDPPointUnder, replacing it when that fuel is higher.
        /// Candidates without a comparison are ignored.
        /// </summary>
        private void AddPDPPointToMinMax(IntermediateRoutePosition pdpPoint)
        {
            if (pdpPoint == null || pdpPoint.CompareValue == null)
            {
                return;
            }

            // A route distance of zero is taken as unset and is derived from the waypoint's route
            // distance plus AdditionalMiles, since both bisection directions read it from the
            // stored bounds.
            if (Math.Abs(pdpPoint.RouteDistanceToPosition) < double.Epsilon)
            {
                pdpPoint.RouteDistanceToPosition = m_PDPInitialRoute.GetRouteDistanceToWaypoint(pdpPoint.RoutePoint) + pdpPoint.AdditionalMiles;
            }

            if (pdpPoint.CompareValue.Difference.In(new Pound()) < 0)
            {
                if (m_MinimumPDPPointOver == null)
                {
                    m_MinimumPDPPointOver = pdpPoint;
                    return;
                }

                if (m_MinimumPDPPointOver.CompareValue.NewRouteTotalFuelValue > pdpPoint.CompareValue.NewRouteTotalFuelValue)
                {
                    m_MinimumPDPPointOver = pdpPoint;
                    return;
                }
            }
            else
            {
                if (m_MaximumPDPPointUnder == null)
                {
                    m_MaximumPDPPointUnder = pdpPoint;
                    return;
                }

                if (m_MaximumPDPPointUnder.CompareValue.NewRouteTotalFuelValue < pdpPoint.CompareValue.NewRouteTotalFuelValue)
                {
                    m_MaximumPDPPointUnder = pdpPoint;
                }
            }
        }

        /// <summary>
        /// Requests the baseline calculation for the initial route and blocks the calling thread on
        /// a ManualResetEvent until the callback runs. The wait has no timeout, so the method
        /// returns only after the callback has signalled.
        /// </summary>
        private bool CalculatePDPBaseline(EFlightSpecification flightSpec, EFlightRoute route)
        {
            ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4393 CalculatePDPBaseline STARTING for:" + route.ATCRoute);

            var waitHandle = new System.Threading.ManualResetEvent(false);
            bool baselineFailed = false;

            PPSEXECalculationManagerLocator.PPSEXECalculationManager.RequestPDPBaselineCalculation(flightSpec, route, GetPDPComparisonData,
                calculation =>
                        {
                            // The failure flag is written before Set so the waiting thread sees it
                            // once WaitOne returns.
                            if (calculation.Exception != null)
                            {
                                baselineFailed = true;
                                waitHandle.Set();
                                // The event is set before the rethrow so the waiting thread is
                                // released. The exception is raised inside the callback and
                                // does not reach this method; the recorded failure makes it return false.
                                throw calculation.Exception;
                            }

                            waitHandle.Set();
                            ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4393 this was the CallbackAction for:" + route.ATCRoute);
                        });
            waitHandle.WaitOne();
            waitHandle.Dispose();

            ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4393 CalculatePDPBaseline DONE");

            // Returns false when the calculation reported an exception.
            return !baselineFailed;
        }

        /// <summary>
        /// Starts one task per route; each task requests a candidate calculation and blocks on its
        /// own wait handle until its callback runs. WaitAll holds the caller until every task has
        /// finished. A shared flag that callbacks only ever set to true makes the result false if
        /// any route failed.
        /// </summary>
        private bool CalculatePDPPointCandidates(EFlightSpecification flightSpec, List<EFlightRoute> routes)
        {
            var calculationTasks = new List<Task>();
            bool candidateFailed = false;

            foreach (var route in routes)
            {
                // A route missing its fuel package or baseline fuel is only logged here; it is
                // still sent for calculation.
                if (route.PDPFuelPackage == null || route.PDPFuelPackage.BaseLineActualFuel == null)
                {
                    ASLogManager.Instance.GetLogger(this.GetType()).Debug("CalculatePDPPointCandidates failed for: " + route.ATCRoute + " - route is missing PDPFuelPackage or BaseLineActualFuel");
                }

                ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4393 CalculatePDPPointCandidates STARTING for: " + route.ATCRoute);

                // Each route waits in its own task, so several routes can be calculated at the
                // same time while the caller waits once for all of them.
                Task calculationTask = Task.Factory.StartNew(() =>
                {
                    var waitHandle = new System.Threading.ManualResetEvent(false);

                    PPSEXECalculationManagerLocator.PPSEXECalculationManager.RequestPDPPointCandidateCalculation(flightSpec, route, GetPDPComparisonData,
                        calculation =>
                        {
                            if (calculation.Exception != null)
                            {
                                // Set before Set on the handle so the flag is written before this
                                // task's wait ends; it is read only after WaitAll.
                                candidateFailed = true;
                                waitHandle.Set();
                                ASLogManager.Instance.GetLogger(this.GetType()).Debug(String.Format("PPS-4393 The PDPPointCandidateCalculation failed with an exception: {0}", calculation.Exception));

                                throw calculation.Exception;
                            }

                            waitHandle.Set();
                            ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4393 this was the CallbackAction for:" + route.ATCRoute);
                        });

                    waitHandle.WaitOne();
                    waitHandle.Dispose();
                });

                calculationTasks.Add(calculationTask);
            }

            System.Threading.Tasks.Task.WaitAll(calculationTasks.ToArray());

            ASLogManager.Instance.GetLogger(this.GetType()).Debug("PPS-4393 CalculatePDPPointCandidates DONE");

            return !candidateFailed;
        }

        /// <summary>
        /// Callback given to the calculation manager for every request: runs the flight
        /// calculator's route comparison data step for the given specification, route and
        /// calculation type, then returns null, so nothing comes back through the return value.
        /// </summary>
        private IFlightLog GetPDPComparisonData(IEFlightSpecification flightSpecification, EFlightRoute flightRoute, EFlightCalculationType calculationType)
        {
            m_FlightCalculator.Instance.CalculateRouteCompareData(flightSpecification, flightRoute, calculationType);

            return null;
        }
    }
}
