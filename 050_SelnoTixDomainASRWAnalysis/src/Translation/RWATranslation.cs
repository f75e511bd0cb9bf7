/*
 * Turns runway-analysis requests into GarneRix web-service messages and turns the service's
 * replies back into ERWAResult objects. The full, landing and takeoff requests all go through
 * Fill. Fill builds one flight log from the flight specification: airports as ICAO identifiers
 * only, masses in kilograms and times in minutes, with null inputs passed on as null. The reply
 * translators use Translate or call AddResults directly. AddResults splits the service's airport
 * results into a takeoff result at the departure airport and landing results for the other
 * airports, and ToMass reads back whatever mass unit the service names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;
using WSAirport = GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Airport;
using WSAircraft = GarneRixWebService.RunwayAnalysisGarneRixServiceReference.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Adapter;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASRWAnalysis.Translation
{
    /// <summary>
    /// Turns a runway-analysis request into the GarneRix runway-analysis service's messages and its
    /// replies into results. Units are named as the GarneRix UI wrapper names them: masses go as
    /// "Kilogram", times as "Minutes".
    /// </summary>
    public static class RWATranslation
    {
        /// <summary>
        /// The commercial flight number, else the ATC callsign.
        /// </summary>
        public static string GetFlightNumber(this IEFlightSpecification spec)
        {
            // Null and empty are treated alike, so a commercial flight number of "" still falls
            // back to the ATC callsign.
            return string.IsNullOrEmpty(spec.CommercialFlightNumber) ? spec.ATCCallsign : spec.CommercialFlightNumber;
        }

        public static RWARequest TranslateToWebServiceRequest(this IERWARequest request)
        {
            // Fill sets the shared fields on the object it is given and returns that same object
            // with its own type, so the landing and takeoff variants below carry the same flight
            // log as this one.
            return Fill(new RWARequest(), request);
        }

        public static LandingRWARequest TranslateToWebServiceLandingRequest(this IERWARequest request)
        {
            return Fill(new LandingRWARequest(), request);
        }

        public static TakeOffRWARequest TranslateToWebServiceTakeoffRequest(this IERWARequest request)
        {
            return Fill(new TakeOffRWARequest(), request);
        }

        public static ReportRWARequest TranslateToWebServiceReportRequest(this IERWARequest request)
        {
            // Report requests carry only the flight's GUID and the provider type, with no flight
            // log.
            return new ReportRWARequest { FlightSpecGuid = request.FlightSpec.Gufi, ProviderType = request.ProviderType };
        }

        public static StatusRequest TranslateToWebServiceStatusRequest(this IERWARequest request)
        {
            return new StatusRequest { FlightSpecGuid = request.FlightSpec.Gufi };
        }

        public static IERWAResult TranslateToERWAResultBoth(this RWAResponse response, IERWARequest request)
        {
            // The two flags are takeoff then landing: both here, takeoff only and landing only in
            // the next two methods.
            return Translate(response, request, true, true);
        }

        public static IERWAResult TranslateToERWAResultTakeoff(this RWAResponse response, IERWARequest request)
        {
            return Translate(response, request, true, false);
        }

        public static IERWAResult TranslateToERWAResultLanding(this RWAResponse response, IERWARequest request)
        {
            return Translate(response, request, false, true);
        }

        /// <summary>
        /// The report's text with the results calculated so far.
        /// </summary>
        public static IERWAResult TranslateToERWAResultTLR(this RWAResponse response, IERWARequest request)
        {
            var result = Translate(response, request, true, true);
            // The report text is copied after Translate, which does not read it.
            result.RWAReport = response.Report;
            return result;
        }

        /// <summary>
        /// Succeeds once the service holds results for the flight.
        /// </summary>
        public static IERWAResult TranslateToERWAResultPolling(this RWACalculationResult response, IERWARequest request)
        {
            // Only the GUID and the airport results are read here; the reply carries no error text
            // to copy.
            var result = new ERWAResult { FlightId = response.FlightSpecGuid.ToString() };
            AddResults(result, response.AirportResultList, request, true, true);
            // Success depends only on the result list. A null or empty array gives false with the
            // fixed error text, and AddResults has already returned without adding anything.
            result.Success = response.AirportResultList != null && response.AirportResultList.Length > 0;
            if (!result.Success)
            {
                result.ErrorText = "No runway analysis results yet.";
            }
            return result;
        }

        /// <summary>
        /// The flight's airports once its analysis is completed, else none.
        /// </summary>
        public static IList<IAirport> TranslateToERWAResultStatus(this StatusResponse response, IERWARequest request)
        {
            // The status is compared ignoring case; any other status, including null, yields an
            // empty list.
            if (!string.Equals(response.Status, "Completed", StringComparison.OrdinalIgnoreCase))
            {
                return new List<IAirport>();
            }
            var spec = request.FlightSpec;
            // The order is departure, destination, ALT1, ALT2, DALT, and missing airports are
            // dropped, so the list holds zero to five entries.
            return new[] { spec.DepartureAirport, spec.DestinationAirport, spec.ALT1, spec.ALT2, spec.DALT }.Where(a => a != null).ToList();
        }

        private static T Fill<T>(T wsRequest, IERWARequest request) where T : RWARequest
        {
            var spec = request.FlightSpec;
            // Only ProviderType and FlightLog are set; any other field of the request object stays
            // as it was.
            wsRequest.ProviderType = request.ProviderType;
            wsRequest.FlightLog = new RWAFlightLog
            {
                FlightSpecification = new RWAFlightSpecification
                {
                    FlightSpecGuid = spec.Gufi,
                    FlightNumber = spec.GetFlightNumber(),
                    User = spec.User == null ? null : new User { UserName = spec.User.UserNameString, AccountICAO = spec.User.CurrentAccount?.ICAO_ID },
                    DepartureAirport = ToAirport(spec.DepartureAirport),
                    DestinationAirport = ToAirport(spec.DestinationAirport),
                    ALT1 = ToAirport(spec.ALT1),
                    ALT2 = ToAirport(spec.ALT2),
                    DALT = ToAirport(spec.DALT),
                    Acft = spec.Aircraft == null ? null : new WSAircraft
                    {
                        Registration = spec.Aircraft.TailNumber,
                        AircraftType = spec.Aircraft.Type?.Model,
                        TakeOffWeight = ToWeight(request.TakeOffWeight),
                        LandingWeight = ToWeight(request.LandingWeight)
                    }
                },
                Fuel = request.Fuel == null ? null : new FuelPackage
                {
                    EnrouteFuel = ToWeight(request.Fuel.TripFuel),
                    TaxiFuel = ToWeight(request.Fuel.TaxiFuel),
                    MinTotalFuel = ToWeight(request.Fuel.MinimumRequiredFuel),
                    MaxTotalFuel = ToWeight(request.Fuel.AircraftActualFuelLimit)
                },
                Times = new GarneRixWebService.RunwayAnalysisGarneRixServiceReference.FlightTimes
                {
                    ScheduledTimeOfDeparture = spec.DepartureTime,
                    EstimatedTimeOfArrival = spec.EstimatedArrivalTime,
                    TimeToDestination = ToTime(request.FlightTimes?.TimeToDestination),
                    Alternate1Time = ToTime(request.FlightTimes?.Alternate1Time),
                    Alternate2Time = ToTime(request.FlightTimes?.Alternate2Time)
                }
            };
            return wsRequest;
        }

        private static WSAirport ToAirport(IAirport airport)
        {
            return airport == null ? null : new WSAirport { ICAO = airport.Identifier };
        }

        private static Weight ToWeight(ASMass mass)
        {
            // The unit name "Kilogram" written here is the same string ToMass matches when reading
            // masses back.
            return mass == null ? null : new Weight { Value = mass.In(new Kilogram(), -1), Unit = "Kilogram" };
        }

        private static Time ToTime(ASTime time)
        {
            return time == null ? null : new Time { Value = time.In(new Minute(), -1), Unit = "Minutes" };
        }

        private static ASMass ToMass(Weight weight)
        {
            if (weight == null)
            {
                return null;
            }
            IMassUnit unit;
            switch (weight.Unit)
            {
                // The unit names are matched exactly and case-sensitively. Any other string,
                // including null or "Kilograms", is read as pounds.
                case "Kilogram": unit = new Kilogram(); break;
                case "Tonnes": unit = new Tonne(); break;
                default: unit = new Pound(); break;
            }
            // For example, Value 80 with Unit "Tonnes" gives 80 tonnes, while the same value with
            // "tonnes" gives 80 pounds.
            return ASMass.Create(weight.Value, unit);
        }

        private static ERWAResult Translate(RWAResponse response, IERWARequest request, bool takeoff, bool landing)
        {
            var result = new ERWAResult
            {
                FlightId = response.FlightSpecGuid.ToString(),
                ErrorText = response.ErrorMessage,
                Message = response.Status,
                Success = string.IsNullOrEmpty(response.ErrorMessage) && response.FlightSpecGuid != Guid.Empty
            };
            // A reply without a CalculationResult passes null, which leaves both Takeoff and
            // Landing unset.
            AddResults(result, response.CalculationResult?.AirportResultList, request, takeoff, landing);
            return result;
        }

        /// <summary>
        /// Results at the departure airport are the takeoff's; the first of them is taken. The
        /// others are landing results, one per airport.
        /// </summary>
        private static void AddResults(ERWAResult result, AirportCalculationResult[] airports, IERWARequest request, bool takeoff, bool landing)
        {
            if (airports == null)
            {
                return;
            }
            // With no departure airport this is null, so only results whose ICAO id is also null
            // count as takeoff results.
            string departure = request.FlightSpec.DepartureAirport?.Identifier;
            if (takeoff)
            {
                // Only the first departure match becomes the takeoff result. Further departure
                // entries are dropped here and are excluded from the landing list too.
                var dep = airports.FirstOrDefault(a => a.AirportICAOId == departure);
                if (dep != null)
                {
                    result.Takeoff = new ERWATakeoffResult { TakeOffFlap = dep.Flap, SelectedRunway = dep.Runway, LimitCode = dep.LimitCode, MaxRunwayTakeOffWeight = ToMass(dep.MaxWeight) };
                }
            }
            if (landing)
            {
                // Landing is set whenever landing results are asked for and the array is not null,
                // even if its list ends up empty. Each non-departure entry becomes one landing
                // result, in the service's order.
                result.Landing = new ERWALandingResult
                {
                    LandingAirportResultList = airports.Where(a => a.AirportICAOId != departure)
                        .Select(a => (IERWALandingAirportResult)new ERWALandingAirportResult { AirportICAOId = a.AirportICAOId, LandingFlap = a.Flap, SelectedRunway = a.Runway, LimitCode = a.LimitCode, MaxRunwayLandingWeight = ToMass(a.MaxWeight) })
                        .ToList()
                };
            }
        }
    }
}
