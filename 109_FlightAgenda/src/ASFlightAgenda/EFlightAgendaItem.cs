using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace ASFlightAgenda.Entity
{
    /// <summary>
    /// One recurring flight of the agenda: flight number, times of day, the days it flies ("1234567", Monday first, a
    /// '0' for a day it doesn't) and the period from FromDate to ToDate.
    /// </summary>
    public class EFlightAgendaItem : IEFlightAgendaItem
    {
        public int Id { get; set; }
        public string FlightNumber { get; set; }
        public TimeSpan Std { get; set; }
        public TimeSpan Sta { get; set; }
        public string Days { get; set; } = "1234567";
        public DateTime FromDate { get; set; } = DateTime.UtcNow.Date;
        public DateTime ToDate { get; set; } = DateTime.UtcNow.Date;
        public string DepartureAirport { get; set; }
        public string ArrivalAirport { get; set; }
        public string Aircraft { get; set; }
        public string Pic { get; set; }
        public string Route { get; set; }

        public int GetIdentifier() => Id;

        public bool Equals(IEFlightAgendaItem other) => other != null && other.Id == Id && other.FlightNumber == FlightNumber
            && other.Std == Std && other.Days == Days && other.FromDate == FromDate && other.ToDate == ToDate;
    }

    /// <summary>One dated flight that the agenda expands into, as it is uploaded to the flight list.</summary>
    public class EFlightListSpecification : IEFlightListSpecification
    {
        public string FlightNumber { get; set; }
        public DateTime Std { get; set; }
        public DateTime Sta { get; set; }
        public string DepartureAirport { get; set; }
        public string ArrivalAirport { get; set; }
        public string Aircraft { get; set; }
        public string Pic { get; set; }

        public string GetIdentifier() => FlightNumber + Std.ToString("yyyyMMddHHmm");

        public bool Equals(IEFlightListSpecification other) => other != null && other.GetIdentifier() == GetIdentifier();
    }
}
