// Stand-in back-end (see Program.cs): the legacy scheduled-flight service. It takes an airline's
// schedule for a known PPS name (users.txt) and keeps each flight it received, one line each, in
// data/records/scheduledflights.txt; the legacy and the new scheduled-flight services answer the
// account's flights from those lines (a flight's id is its line number). The flight registration
// service answers the flights that the crew briefing holds, from data/registeredflights.txt and
// data/records/registeredflights.txt.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;
using System.ServiceModel;
using System.Text;
using ASUploadScheduleFlightsLegacy;
using SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
using SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;
using SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;
using FR = SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
using RS = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;
using Airport = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference.Airport;
using AirportType = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference.AirportType;
using Crew = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference.Crew;
using Load = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference.Load;
using LoadType = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference.LoadType;
using LoadUnit = SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference.LoadUnit;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public partial class LegacyScheduledFlightStandIn : ILegacyScheduledFlight
    {
        private readonly DataFiles m_Data;

        public LegacyScheduledFlightStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights)
        {
            if (!m_Data.Rows("users").Any(r => string.Equals(r[2], ppsName, System.StringComparison.OrdinalIgnoreCase)))
                return new clsResponse { SUCCEED = false, ERRORMESSAGE = "Unknown PPS name '" + ppsName + "'." };

            var incomplete = flights.FirstOrDefault(f => string.IsNullOrEmpty(f.FLT) || string.IsNullOrEmpty(f.DEP) || string.IsNullOrEmpty(f.DEST));
            if (incomplete != null)
                return new clsResponse { SUCCEED = false, ERRORMESSAGE = "Flight " + incomplete.FLT + " lacks its flight number, departure or destination." };

            foreach (var f in flights)
                m_Data.Record("scheduledflights", ppsName, f.FLT, f.ACFT, f.DEP, f.DEST, f.ALT1, f.ALT2, f.STD.ToString("s"), f.STA.ToString("s"),
                              f.PAX, f.CARGO, f.FL, f.CMD, f.COP, f.CA1, f.CA2, f.RefNumber);
            return new clsResponse { SUCCEED = true, ERRORMESSAGE = string.Empty };
        }

        /// <summary>The uploaded flights of the account; the crew-briefing (CB...) and filing (FP...) fields stay empty.</summary>
        public clsFlightInfoPPS[] RetrieveLegacyScheduledFlights(string ppsName)
        {
            return Uploaded(m_Data, ppsName).Select(f => new clsFlightInfoPPS
            {
                ID = f.Id, UNIQUEGUID = f.Gufi, PPSNAME = f.Row[0], FLT = f.Row[1], ATCCallsign = f.Row[1], ACFT = f.Row[2], DEP = f.Row[3], DEST = f.Row[4],
                ALT1 = f.Row[5], ALT2 = f.Row[6], STD = f.Std.ToString("yyyyMMddHHmmss"), STA = f.Sta.ToString("yyyyMMddHHmmss"), AUTOMAN = "AUTO",
                PAX = int.Parse(f.Row[9]), CARGO = int.Parse(f.Row[10]), FL = f.Row[11], CMD = f.Row[12], COP = f.Row[13], CA1 = f.Row[14], CA2 = f.Row[15],
                FPSTATUS = "UNDEFINED"
            }).ToArray();
        }

        internal class UploadedFlight
        {
            public int Id;
            public Guid Gufi;
            public string[] Row;
            public DateTime Std;
            public DateTime Sta;
        }

        /// <summary>The lines of data/records/scheduledflights.txt of the account, numbered from 1 over all accounts.</summary>
        internal static IEnumerable<UploadedFlight> Uploaded(DataFiles data, string ppsName)
        {
            return data.Records("scheduledflights")
                       .Select((r, i) => new UploadedFlight { Id = i + 1, Gufi = new Guid(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(string.Join(";", r)))), Row = r,
                                                              Std = DateTime.Parse(r[7], CultureInfo.InvariantCulture), Sta = DateTime.Parse(r[8], CultureInfo.InvariantCulture) })
                       .Where(f => string.Equals(f.Row[0], ppsName, StringComparison.OrdinalIgnoreCase));
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RetrieveScheduledFlightStandIn : IRetrieveScheduledFlight
    {
        private readonly DataFiles m_Data;

        public RetrieveScheduledFlightStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>The account's uploaded flights that depart in the window; the user must belong to the account.</summary>
        public ScheduledFlightCollection GetScheduledFlights(string accountName, string userName, string password, DateTime from, DateTime to)
        {
            if (!string.Equals(m_Data.User(userName, password)?[2], accountName, StringComparison.OrdinalIgnoreCase))
                throw new FaultException("Unknown user name or wrong password for the account '" + accountName + "'.");
            var flights = new ScheduledFlightCollection();
            foreach (var f in LegacyScheduledFlightStandIn.Uploaded(m_Data, accountName).Where(f => f.Std >= from && f.Std <= to))
            {
                var airports = new[] { AirportType.Origin, AirportType.Destination, AirportType.Alternate1, AirportType.Alternate2 }
                    .Select((type, i) => new Airport { Type = type, Icao = f.Row[3 + i] }).Where(a => !string.IsNullOrEmpty(a.Icao));
                var crew = new[] { "PIC", "FO", "CA1", "CA2" }.Select((type, i) => new Crew { Type = type, Code = f.Row[12 + i] }).Where(c => !string.IsNullOrEmpty(c.Code));
                flights.Add(new ScheduledFlight
                {
                    ScheduledFlightId = f.Id, Gufi = f.Gufi, ExternalFlightId = f.Row[16], AutomaticProcessing = true,
                    AdditionalFlightPlanInfo = new AdditionalFlightPlanInfo { AirTrafficControlTypeOfFlight = ATCFlightType.Schedule },
                    AircraftRegistration = f.Row[2], IcaoFlightNumber = f.Row[1], CommercialFlightNumber = f.Row[1], Airports = airports.ToArray(),
                    ScheduledTimeOfDeparture = f.Std, ScheduledTimeOfArrival = f.Sta, PassThrough = new PassThrough[0],
                    AircraftLoad = new[] { new Load { Type = LoadType.Load, Unit = LoadUnit.KG, Value = double.Parse(f.Row[10], CultureInfo.InvariantCulture) } },
                    AircraftMass = new RS.Mass[0], Passenger = new[] { new Pax { Type = PaxType.Unknown, Quantity = int.Parse(f.Row[9]) } }, Crew = crew.ToArray()
                });
            }
            return flights;
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public partial class FlightRegistrationStandIn : IFlightRegistration
    {
        private readonly DataFiles m_Data;

        public FlightRegistrationStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>
        /// The account's rows of data/registeredflights.txt and data/records/registeredflights.txt
        /// that depart in the window; the user must belong to the account.
        /// </summary>
        public RegisteredFlight[] GetRegisteredFlights(string accountName, string userName, string password, DateTime from, DateTime to)
        {
            if (!string.Equals(m_Data.User(userName, password)?[2], accountName, StringComparison.OrdinalIgnoreCase))
                throw new FaultException("Unknown user name or wrong password for the account '" + accountName + "'.");
            return m_Data.Rows("registeredflights").Concat(m_Data.Records("registeredflights"))
                         .Where(r => string.Equals(r[0], accountName, StringComparison.OrdinalIgnoreCase))
                         .Select(Flight).Where(f => f.FlightPlan.FlightIdentification.ScheduledTimeOfDeparture >= from && f.FlightPlan.FlightIdentification.ScheduledTimeOfDeparture <= to)
                         .ToArray();
        }

        // account;scheduled flight id;tail;flight number;dep;dest;alt1;alt2;STD;STA;FL;ATC route;route name;pax;total fuel kg;
        // flight time min;recalculated;crew (duty:code, comma-separated)
        private static RegisteredFlight Flight(string[] r)
        {
            DateTime std = DateTime.Parse(r[8], CultureInfo.InvariantCulture), sta = DateTime.Parse(r[9], CultureInfo.InvariantCulture);
            var types = new[] { FR.AirportType.Origin, FR.AirportType.Destination, FR.AirportType.Alternate1, FR.AirportType.Alternate2 };
            var airports = types.Select((type, i) => new FR.Airport { Type = type, ICAOCode = r[4 + i] }).Where(a => !string.IsNullOrEmpty(a.ICAOCode)).ToArray();
            int minutes = int.Parse(r[15]);
            return new RegisteredFlight
            {
                FlightPlan = new FlightPlan
                {
                    FlightIdentification = new FlightIdentification { Gufi = Gufi(r[0], r[1]), IcaoFlightNumber = r[3], CommercialFlightNumber = r[3], ScheduledTimeOfDeparture = std, DepartureAirport = airports[0], ArrivalAirport = airports[1] },
                    ScheduleFlightInformation = new ScheduleFlightInformation { ScheduledFlightId = int.Parse(r[1]), AutomaticProcessing = true },
                    RecalculationInformation = new RecalculationInformation { IsRecalculated = bool.Parse(r[16]) },
                    AircraftInformation = new AircraftInformation { AircraftRegistration = r[2] },
                    Airports = airports,
                    FlightPlanSummary = new FlightPlanSummary { EstimatedOffBlockTime = std, ScheduledTimeOfArrival = sta, EstimatedTimeOfArrival = std.AddMinutes(minutes), EstimatedEnrouteTime = TimeSpan.FromMinutes(minutes) },
                    AdditionalFlightPlanInformation = new AdditionalFlightPlanInformation
                    {
                        TypeOfFlight = ATCTypeOfFlight.Schedule,
                        PassengerInformation = new PassengerInformation { PassengerTotal = int.Parse(r[13]), PassengerList = new[] { new Passenger { Type = PassengerType.Unknown, Quantity = int.Parse(r[13]) } } }
                    },
                    RouteInformation = new RouteInformation { InitialFlightLevel = int.Parse(r[10]), RouteDescription = r[11], RouteName = r[12], ASRouteKey = r[4] + r[5] + r[10], RouteOptimization = new RouteOptimization() },
                    FuelInformation = new FuelInformation { FuelUnit = FuelUnit.Kilograms, FuelTotal = double.Parse(r[14], CultureInfo.InvariantCulture), FuelList = new[] { new Fuel { Type = FuelType.Total, Unit = FuelUnit.Kilograms, EstimatedWeight = double.Parse(r[14], CultureInfo.InvariantCulture), DurationInMinutes = minutes } } },
                    CrewInformation = new CrewInformation { CrewList = r[17].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(c => new FR.Crew { Type = c.Split(':')[0], Code = c.Split(':')[1] }).ToArray() },
                    LoadList = new FR.Load[0],
                    MassList = new FR.Mass[0]
                }
            };
        }
    }
}
