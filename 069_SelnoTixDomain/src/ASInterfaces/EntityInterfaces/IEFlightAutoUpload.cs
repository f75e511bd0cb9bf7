/*
 * Declares the criteria of an auto-upload entry: flight number, tail number, airports, weekdays
 * and an optional date range.
 */
using System;
using System.Collections.Generic;


namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightAutoUpload
    {
        string FlightNumber { get; set; }
        string TailNumber { get; set; }
        string DepartureAirportIdentifier { get; set; }
        string DestinationAirportIdentifier { get; set; }
        List<DayOfWeek> WeekDays { get; set; }
        /// <summary>
        /// FromDate and ToDate are nullable, so an entry can leave out either bound.
        /// </summary>
        DateTime? FromDate { get; set; }
        DateTime? ToDate { get; set; }
    }
}
