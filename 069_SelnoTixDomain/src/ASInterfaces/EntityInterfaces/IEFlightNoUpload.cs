/*
 * Declares the criteria of a no-upload entry: aircraft types, flight and tail numbers, airports,
 * weekdays and an optional date range.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightNoUpload
    {
        /// <summary>
        /// TypeOfAircraft takes several IEAircraft values, while TailNumber is a single string.
        /// </summary>
        IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
        string FlightNumber { get; set; }
        string TailNumber { get; set; }
        string DepartureAirportIdentifier { get; set; }
        string DestinationAirportIdentifier { get; set; }
        List<DayOfWeek> WeekDays { get; set; }
        DateTime? FromDate { get; set; }
        DateTime? ToDate { get; set; }
    }
}
