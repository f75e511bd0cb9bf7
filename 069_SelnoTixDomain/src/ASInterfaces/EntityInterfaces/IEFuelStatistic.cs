/*
 * Carries statistics for a departure and destination airport pair and a set of aircraft types: a
 * flight count, two percentile-named values and free-text notes.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFuelStatistic
    {
        string DepartureAirportIcaoCode { get; set; }
        string DestinationAirportIcaoCode { get; set; }
        IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
        /// <summary>
        /// These counts are nullable, so a missing value stays distinct from zero.
        /// </summary>
        int? NumberOfFlights { get; set; }
        int? StatisticPercent95 { get; set; }
        int? StatisticPercent99 { get; set; }
        string Notes { get; set; }
    }
}
