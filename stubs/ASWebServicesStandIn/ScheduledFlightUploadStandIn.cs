// Stand-in back-end (see Program.cs): the scheduled-flight service that 109's flight agenda uploads
// its dated flights to. A user of the account (users.txt) adds flights to the account's flight list:
// each is kept as a line of data/records/scheduledflights.txt, where the legacy and the retrieving
// scheduled-flight services find it (ScheduledFlightServices.cs).
using System;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class ScheduledFlightUploadStandIn : IScheduledFlight
    {
        private readonly DataFiles m_Data;

        public ScheduledFlightUploadStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public FlightChanges UploadScheduledFlights(string userName, string password, string accountName, Flight[] flights)
        {
            if (!string.Equals(m_Data.User(userName, password)?[2], accountName, StringComparison.OrdinalIgnoreCase))
                throw new FaultException("Unknown user name or wrong password for the account '" + accountName + "'.");

            Func<Flight, AirportType, string> icao = (f, type) => f.Airports?.FirstOrDefault(a => a.Type == type)?.Icao;
            var incomplete = flights.FirstOrDefault(f => string.IsNullOrEmpty(f.CommercialFlightNumber) || string.IsNullOrEmpty(icao(f, AirportType.Departure)) || string.IsNullOrEmpty(icao(f, AirportType.Arrival)));
            if (incomplete != null)
                throw new FaultException("Flight " + incomplete.CommercialFlightNumber + " lacks its flight number, departure or arrival airport.");

            // the legacy service's line: account;FLT;ACFT;DEP;DEST;ALT1;ALT2;STD;STA;PAX;CARGO;FL;CMD;COP;CA1;CA2;reference
            foreach (var f in flights)
                m_Data.Record("scheduledflights", accountName, f.CommercialFlightNumber, f.AircraftRegistration, icao(f, AirportType.Departure), icao(f, AirportType.Arrival), "", "",
                              f.ScheduledTimeOfDeparture.ToString("s"), f.ScheduledTimeOfArrival.ToString("s"), 0, 0, "",
                              f.Crew?.FirstOrDefault(c => c.Type == "PIC")?.Code, "", "", "", "");
            return new FlightChanges();
        }
    }
}
