/*
 * Describes one adequate-airport rule: the airports it supplies, an on/off flag, and optional
 * limits by weekday, date range, time of day, departure and destination airport identifiers, and
 * aircraft type. Every member is a settable property, and how the limits combine is left to
 * implementers.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport
{
    public interface IEAdequateAirport
    {
        IEnumerable<IAirport> AdequateAirports { get; set; }
        bool Active { get; set; }
        List<DayOfWeek> Weekdays { get; set; }
        DateTime? FromDate { get; set; }
        DateTime? ToDate { get; set; }
        TimeSpan? FromTime { get; set; }
        TimeSpan? ToTime { get; set; }
        IEnumerable<string> DepartureAirportIdentifiers { get; set; }
        IEnumerable<string> DestinationAirportIdentifiers { get; set; }
        IEnumerable<string> TypeOfAircrafts { get; set; }
    }
}
