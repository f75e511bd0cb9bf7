// Stand-in back-end (see Program.cs): the GarneRix runway-analysis service. The analysis engine
// itself is not rebuilt: requests are taken in and queued, results come only from what the GarneRix
// UI hands back through SetCalculationResult, and status follows from those records.
using System;
using System.Linq;
using System.ServiceModel;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RunwayAnalysisStandIn : IRWAService
    {
        private readonly object m_Lock = new object();
        private readonly DataFiles m_Data;

        public RunwayAnalysisStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public RWAResponse GetRunwayAnalysis(RWARequest request) => Queue(request, "runway");

        public RWAResponse GetLandingRunwayAnalysis(LandingRWARequest request) => Queue(request, "landing");

        public RWAResponse GetTakeOffRunwayAnalysis(TakeOffRWARequest request) => Queue(request, "takeoff");

        public RWAResponse GetRunwayAnalysisReport(ReportRWARequest request)
        {
            return new RWAResponse { FlightSpecGuid = request.FlightSpecGuid, Status = Status(request.FlightSpecGuid), CalculationResult = GetRunwayAnalysisTLR(request) };
        }

        public RWACalculationResult GetRunwayAnalysisTLR(ReportRWARequest request)
        {
            var results = m_Data.Records("rwa-results").Where(r => r[0] == request.FlightSpecGuid.ToString())
                                .Select(r => new AirportCalculationResult { AirportICAOId = r[1], Runway = r[2], Flap = r[3], LimitCode = r[4], SolutionID = r[5],
                                    MaxWeight = r.Length > 7 && r[6].Length > 0 ? new Weight { Value = double.Parse(r[6], System.Globalization.CultureInfo.InvariantCulture), Unit = r[7] } : null });
            return new RWACalculationResult { FlightSpecGuid = request.FlightSpecGuid, AirportResultList = results.ToArray() };
        }

        public StatusResponse GetRunwayAnalysisStatus(StatusRequest request)
        {
            return new StatusResponse { FlightSpecGuid = request.FlightSpecGuid, Status = Status(request.FlightSpecGuid) };
        }

        /// <summary>
        /// Opens a new analysis for the flight; its id is one more than the analyses opened so far.
        /// </summary>
        public AdvancedInitResponse GetValuesInitilzeGarneRixUI(StatusRequest request)
        {
            lock (m_Lock)
            {
                int analysisId = m_Data.Records("rwa-analyses").Count + 1;
                m_Data.Record("rwa-analyses", analysisId, request.FlightSpecGuid);
                return new AdvancedInitResponse
                {
                    FlightPlanAnalysisId = analysisId,
                    AirlineIcao = m_Data.Value("garnerix", "AirlineIcao"),
                    GarneRixSystemCode = m_Data.Value("garnerix", "GarneRixSystemCode")
                };
            }
        }

        public AdvancedResultResponse SetCalculationResult(AdvancedResultRequest request)
        {
            if (request.AirportResultList == null || request.AirportResultList.Length == 0)
                return new AdvancedResultResponse { IsValid = false, Error = "No airport results for flight " + request.FlightSpecGuid };

            foreach (var airport in request.AirportResultList)
                m_Data.Record("rwa-results", request.FlightSpecGuid, airport.AirportICAOId, airport.Runway, airport.Flap, airport.LimitCode, airport.SolutionID,
                              airport.MaxWeight?.Value.ToString(System.Globalization.CultureInfo.InvariantCulture), airport.MaxWeight?.Unit);
            m_Data.Record("rwa-status", request.FlightSpecGuid, "Completed");
            return new AdvancedResultResponse { IsValid = true };
        }

        public bool AddLogMessages(LogRequest request)
        {
            m_Data.Record("rwa-log", request.Gufi, request.Icao, request.LogType, request.LogLink, (request.Message ?? string.Empty).Replace("\n", " ").Replace(";", ","));
            return true;
        }

        private RWAResponse Queue(RWARequest request, string kind)
        {
            Guid flight = request.FlightLog?.FlightSpecification?.FlightSpecGuid ?? Guid.Empty;
            if (flight == Guid.Empty)
                return new RWAResponse { Status = "Rejected", ErrorMessage = "The request names no flight specification." };

            m_Data.Record("rwa-status", flight, "Queued", kind);
            var spec = request.FlightLog.FlightSpecification;
            m_Data.Record("rwa-flights", flight, spec.DepartureAirport?.ICAO, spec.DestinationAirport?.ICAO, spec.ALT1?.ICAO, spec.ALT2?.ICAO, spec.DALT?.ICAO);
            return new RWAResponse { FlightSpecGuid = flight, Status = "Queued" };
        }

        private string Status(Guid flight)
        {
            return m_Data.Records("rwa-status").LastOrDefault(r => r[0] == flight.ToString())?[1] ?? "Unknown";
        }
    }
}
