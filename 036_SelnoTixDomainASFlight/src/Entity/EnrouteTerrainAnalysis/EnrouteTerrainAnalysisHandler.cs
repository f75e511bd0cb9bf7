/*
 * Runs an enroute terrain analysis for a flight and turns its outcome into a result that may lower
 * the aircraft's take-off mass limit. CalculateEnrouteTerrainAnalysis converts the spec and log
 * into transfer objects and gathers driftdown airports, filling in defaults along the route when
 * the spec has none. It then starts the analysis manager on a background task and polls until a
 * result arrives, the task faults or a configurable timeout passes. A result that is not in the
 * Error state is marked as a success, compared with the spec's take-off mass limit in the
 * aircraft's mass unit, and its maximum is stored back on the spec. The flight spec is shared
 * state: both its driftdown airport list and its terrain-analysis mass limit are written here.
 */
namespace SelnoTix.Domain.ASFlight.Entity.EnrouteTerrainAnalysis
{
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Linq;
    using System.Threading.Tasks;
    using SelnoTix.Domain.Aircraft;
    using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
    using SelnoTix.Domain.ASFlight.FlightLog;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASFlight.Mediator;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.Domain.Airport;
    using SelnoTix.Domain.ServiceInterfaces.Entity;
    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.Utility.ASErrorHandling;
    using SelnoTix.Utility.ASUnits;
    using SelnoTix.Utility.ASUnits.ASMass;
    using SelnoTix.Utility.ASUnits.Length;
    using SelnoTix.Utility.ASUnits.Time;

    public class EnrouteTerrainAnalysisHandler
    {
        private static readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(EnrouteTerrainAnalysisHandler));

        /// <summary>
        /// Calculate Enrouter Tr√¶n Analyse
        /// </summary>
        /// <param name="iFlightSpec">Flight specification</param>
        /// <param name="iFlightLog">Flight log to base the performance calculation on.</param>
        /// <returns>Calculation result</returns>
        public EnrouteTerrainAnalysisResult CalculateEnrouteTerrainAnalysis(
            IEFlightSpecification iFlightSpec,
            IFlightLog iFlightLog)
        {
            var error = string.Empty;
            try
            {
                // The timeout defaults to 180 seconds and is replaced only when the app setting
                // parses as an integer. A setting of 0 makes the first poll time out unless the
                // task has already set result.
                var enrouteTerrainAnalysisTimeoutInSeconds = 180;
                if (int.TryParse(ConfigurationManager.AppSettings["EnrouteTerrainAnalysisCalculationTimeOutValue"],
                        out var newTimeValue))
                {
                    enrouteTerrainAnalysisTimeoutInSeconds = newTimeValue;
                }

                // These casts yield null for other implementations; the later use of flightSpec
                // then throws, and the catch below turns that into an error result.
                var flightLog = iFlightLog as EFlightLog;
                var flightSpec = iFlightSpec as EFlightSpecification;
                var dtoFlightLog = CreateDTOFlightLog(flightSpec, flightLog);
                var suitableAirports = GetListOfDTOAirports(flightSpec);
                // The stopwatch starts before the task, so the timeout covers the whole analysis
                // run.
                var stopWatch = System.Diagnostics.Stopwatch.StartNew();
                EnrouteTerrainAnalysisResult result = null;
                var enrouteTerrainAnalysisManager = new EnrouteTerrainAnalysisManager();
                // The task writes the captured result variable, which the loop below polls; the
                // task itself returns no value.
                var analysisTask = Task.Factory.StartNew(() =>
                {
                    result = enrouteTerrainAnalysisManager.CalculateEnrouteTerrainAnalysis(
                        flightSpec.User,
                        dtoFlightLog,
                        suitableAirports,
                        "Not set",
                        "Not set",
                        "Not set",
                        0,
                        0);
                });

                // Polls every 100 ms. The loop ends when result is set, when the task has faulted,
                // or on timeout. A task that finishes but leaves result null keeps the loop
                // running until the timeout. After a timeout the background task is left running.
                while (result == null)
                {
                    if (analysisTask.IsFaulted)
                    {
                        // GetBaseException unwraps the task's AggregateException, and
                        // ExceptionDispatchInfo rethrows it with its original stack trace into the
                        // catch below.
                        System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(analysisTask.Exception.GetBaseException()).Throw();
                    }

                    if (stopWatch.Elapsed.TotalSeconds > enrouteTerrainAnalysisTimeoutInSeconds)
                    {
                        var msg =
                            $"Unable to perform EnrouteTerrain Analysis.\nTimeout after {enrouteTerrainAnalysisTimeoutInSeconds} seconds!";
                        log.CriticalError(msg);
                        result = new EnrouteTerrainAnalysisResult()
                        {
                            Error = msg
                        };
                        break;
                    }

                    Task.Delay(100).Wait();
                }

                // Error results are returned as they are, and the spec's mass limit is left
                // untouched.
                if (result.State.Equals(EnrouteTerrainAnalysisResultStateTypes.Error))
                {
                    return result;
                }

                var maxTakeOffMass = result.MaxTakeOffWeight.ToASMass();
                var resultMessage = "EnrouteTerrain Analysis completed successfully";
                // Any other state from the service is overwritten with Success here.
                result.State = EnrouteTerrainAnalysisResultStateTypes.Success;
                var aircraftUnit = getAircraftMassUnit(flightSpec.Aircraft as EAircraft);
                // Both masses are rounded to whole units before comparing, so small differences
                // don't count. For example, 150000.6 and 150001.2 both round to 150001 and the
                // state stays Success, while 149999.4 against 150001.2 reports a decrease.
                if (Math.Round(maxTakeOffMass.In(aircraftUnit), 0) <
                    Math.Round(flightSpec.TakeOffMassLimit.In(aircraftUnit), 0))
                {
                    var maxTakeOffMassString = Math.Round(maxTakeOffMass.In(aircraftUnit)).ToString();
                    resultMessage =
                        $"{resultMessage}. Aircraft max. Take Off Mass limit has changed to: {maxTakeOffMassString} {aircraftUnit.Abrevation}";
                    result.State = EnrouteTerrainAnalysisResultStateTypes.Success_with_decreasing_TakeOffMassLimit;
                }

                // The analysed maximum is stored on the spec whether or not it is lower than the
                // current limit.
                flightSpec.TakeOffMassLimitEnrouteTerrainAnalysis = maxTakeOffMass;
                var messageFromService =
                    result.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.EnrouteTerrainAnalysisServiceMessage);
                if (!string.IsNullOrEmpty(messageFromService))
                {
                    log.InfoFormat("EnrouteTerrain Analysis - Message from service:\n{0}", messageFromService);
                }

                result.SetMessage(EnrouteTerrainAnalysisResultMessageTypes.EnrouteTerrainAnalysisResultMessage, resultMessage);

                return result;
            }
            catch (Exception e)
            {
                // The exception details go only to the log; the caller gets a generic message.
                error = "CalculateEnrouteTerrainAnalysis Exception - See the logfile for further information.";
                log.CriticalError($"CalculateEnrouteTerrainAnalysis Exception: '{e.Message}', StackTrace='{e.StackTrace}'");
            }

            return new EnrouteTerrainAnalysisResult
            {
                Error = $"Unable to perform EnrouteTerrain Analysis.\n{error}."
            };
        }

        private EDTOFlightLog CreateDTOFlightLog(
            EFlightSpecification flightSpec,
            EFlightLog flightLog)
        {
            var dtoFlightLog = DTOFlightLogConverter.ToDTOFlightLog(flightSpec, flightLog);

            // The DTO's estimated departure time is set from the departure time already held in
            // the same DTO.
            dtoFlightLog.FlightSpecification.EstimatedDepartureTime = dtoFlightLog.FlightSpecification.DepartureTime;

            // The spec's terrain-analysis limit is zeroed while TakeOffMassLimit is read for the
            // DTO, then restored. The DTO's maximum take-off weight is therefore taken with that
            // field at zero, and the spec keeps its value afterwards.
            var temp = flightSpec.TakeOffMassLimitEnrouteTerrainAnalysis;
            flightSpec.TakeOffMassLimitEnrouteTerrainAnalysis = ASMass.Zero;
            dtoFlightLog.AircraftWeights = new EDTOAircraftWeights
            {
                MaxTakeOffWeight = new EDTOWeight(flightSpec.TakeOffMassLimit)
            };
            flightSpec.TakeOffMassLimitEnrouteTerrainAnalysis = temp;

            return dtoFlightLog;
        }

        private List<EDTOAirport> GetListOfDTOAirports(EFlightSpecification flightSpec)
        {
            var airports = GetDriftdownAirports(flightSpec);
            // A null airport list becomes an empty list, so the analysis always receives a list.
            return airports == null
                ? new List<EDTOAirport>()
                : airports.Select(a => a.ToDTOAirport()).ToList();
        }

        /// <summary>
        /// Get the driftdown airports.
        /// </summary>
        /// <param name="flightSpec">Flight specification. If it holds no driftdown airports, the default driftdown airports along the route are applied.</param>
        /// <returns>A list of airports.</returns>
        private IEnumerable<IAirport> GetDriftdownAirports(EFlightSpecification flightSpec)
        {
            // A null or empty list triggers the defaults; a non-empty list is returned unchanged.
            if (flightSpec.DriftdownAirportList == null || !flightSpec.DriftdownAirportList.Any())
            {
                ApplyDefaultDriftdownAirports(flightSpec);
            }

            return flightSpec.DriftdownAirportList;
        }

        private void ApplyDefaultDriftdownAirports(EFlightSpecification flightSpec)
        {
            if (flightSpec == null || flightSpec.Aircraft == null)
            {
                return;
            }

            // A null list is replaced by an empty one first, so a spec without a route ends up
            // with an empty list rather than null.
            if (flightSpec.DriftdownAirportList == null)
            {
                flightSpec.DriftdownAirportList = new List<IAirport>();
            }

            var route = flightSpec.FlightRoute;
            if (route != null)
            {
                var minRunwayLength = flightSpec.Aircraft.Type?.MinRunwayLength.In(new Feet());

                try
                {
                    // The manager is obtained for the spec's user, and its result replaces the
                    // whole list.
                    MAdequateAirportManager airportManager = MAdequateAirportManager.GetManagerInstance(flightSpec.User);
                    flightSpec.DriftdownAirportList = airportManager.GetDriftdownAirports(route, flightSpec);
                }
                catch (Exception airportException)
                {
                    // On failure the list is set to null and the error is logged;
                    // GetListOfDTOAirports then passes an empty list to the analysis.
                    flightSpec.DriftdownAirportList = null;
                    log.CriticalError("EnrouteTerrainAnalysisHandler - Unknown error when finding driftdown airports", airportException);
                }
            }
        }

        /// <summary>
        /// Falls back to pounds when the aircraft, its type or its weight unit is null.
        /// </summary>
        private IMassUnit getAircraftMassUnit(EAircraft aircraft)
        {
            return aircraft != null && aircraft.Type != null && aircraft.Type.WeightUnit != null
                ? aircraft.Type.WeightUnit
                : new Pound();
        }
    }
}
