// Stand-in back-end (see Program.cs): the flight registration service's calls of the flight list (111), answered
// from the same registered flights as GetRegisteredFlights: the flights in short, and one flight by its gufi.
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;

namespace ASWebServicesStandIn
{
    public partial class FlightRegistrationStandIn
    {
        /// <summary>A registered flight's gufi: the same for the same account and scheduled flight id.</summary>
        private static Guid Gufi(string accountName, string scheduledFlightId)
        {
            using (var md5 = MD5.Create())
                return new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(accountName.ToUpperInvariant() + ";" + scheduledFlightId)));
        }

        public FlightListItem[] GetSlimRegisteredFlights(string accountName, string userName, string password, DateTime from, DateTime to)
            => GetRegisteredFlights(accountName, userName, password, from, to).Select(f => f.FlightPlan).Select(p => new FlightListItem
            {
                Gufi = p.FlightIdentification.Gufi,
                IsRecalculated = p.RecalculationInformation.IsRecalculated,
                AutomaticProcessing = p.ScheduleFlightInformation.AutomaticProcessing,
                CommercialFlightNumber = p.FlightIdentification.CommercialFlightNumber,
                IcaoFlightNumber = p.FlightIdentification.IcaoFlightNumber,
                AircraftRegistration = p.AircraftInformation.AircraftRegistration,
                ScheduledTimeOfDeparture = p.FlightIdentification.ScheduledTimeOfDeparture,
                Departure = Icao(p, AirportType.Origin),
                Destination = Icao(p, AirportType.Destination),
                Alternate1 = Icao(p, AirportType.Alternate1),
                Alternate2 = Icao(p, AirportType.Alternate2),
                ATCRoute = p.RouteInformation.RouteDescription,
                RouteName = p.RouteInformation.RouteName,
                InitialFlightLevel = p.RouteInformation.InitialFlightLevel,
                CMD = p.CrewInformation.CrewList.FirstOrDefault(c => c.Type == "PIC" || c.Type == "CMD")?.Code,
                COP = p.CrewInformation.CrewList.FirstOrDefault(c => c.Type == "FO" || c.Type == "COP")?.Code,
                PassengerTotal = p.AdditionalFlightPlanInformation.PassengerInformation.PassengerTotal,
                FuelUnit = p.FuelInformation.FuelUnit,
                FuelTotal = p.FuelInformation.FuelTotal,
            }).ToArray();

        public RegisteredFlight GetRegisteredFlight(string accountName, string userName, string password, string ppsName, Guid gufi)
            => GetRegisteredFlights(accountName, userName, password, DateTime.MinValue, DateTime.MaxValue).FirstOrDefault(f => f.FlightPlan.FlightIdentification.Gufi == gufi);

        private static string Icao(FlightPlan plan, AirportType type) => plan.Airports.FirstOrDefault(a => a.Type == type)?.ICAOCode;
    }
}
