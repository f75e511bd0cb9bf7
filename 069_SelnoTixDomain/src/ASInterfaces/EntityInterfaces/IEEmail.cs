/*
 * Declares the settable fields of an email entry: matching values for crew member, tail numbers,
 * flight number, departure and destination airports, weekdays and an optional time window, plus
 * the address, subject and body text.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEEmail
    {
        string CrewMemberID { get; set; }
        /// <summary>
        /// TailNumber holds several tail numbers as a sequence, while FlightNumber and the airport
        /// identifiers are single strings.
        /// </summary>
        IEnumerable<string> TailNumber { get; set; }
        string FlightNumber { get; set; }
        string DepartureAirportIdentifier { get; set; }
        string DestinationAirportIdentifier { get; set; }
        List<DayOfWeek> Weekdays { get; set; }
        /// <summary>
        /// Both time bounds are nullable, so either end of the window can be left unset.
        /// </summary>
        DateTime? FromTime { get; set; }
        DateTime? ToTime { get; set; }
        string EmailAddress { get; set; }
        string EmailSubject { get; set; }
        string EmailBody { get; set; }
        #region UnusedParams
        string ToDateNotUsed { get; set; }
        string Num9NotUsed { get; set; }
        string Num10NotUsed { get; set; }
        #endregion
    }
}
