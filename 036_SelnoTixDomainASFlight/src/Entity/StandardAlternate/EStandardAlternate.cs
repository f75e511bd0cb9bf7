/*
 * Describes a standard alternate proposal: a destination, the alternate airports and route for it,
 * and the weekdays, flight number, aircraft types and date/time window it covers. All members are
 * plain settable properties except FromDateTime and ToDateTime, which merge each date with its
 * time of day.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.ManagerInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.StandardAlternate
{    public class EStandardAlternate : IEStandardAlternateProposal
    {
        public IAirport DestinationAirport { get; set; }
        public bool IsActive { get; set; }
        public List<DayOfWeek> Weekdays { get; set; }
        public IEnumerable<IAirport> AlternateAirports { get; set; }
        public string FltNumber { get; set; }
        public IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
        public TimeSpan? FromTime { get; set; }
        public TimeSpan? ToTime { get; set; }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }
        public DateTime? FromDateTime 
        {
            get 
            {
                // Without a time the bare date is returned; without a date the result is null. A
                // FromDate at midnight plus a FromTime of 06:30 gives 06:30 that day.
                if (!FromTime.HasValue)
                    return FromDate;

                if (!FromDate.HasValue)
                    return FromDate;

                return FromDate.Value.Add(FromTime.Value);
            }
        }
        public DateTime? ToDateTime
        {
            get
            {
                // Same merge for the window's end: a missing ToTime yields ToDate alone, and a
                // missing ToDate yields null.
                if (!ToTime.HasValue)
                    return ToDate;

                if (!ToDate.HasValue)
                    return ToDate;

                return ToDate.Value.Add(ToTime.Value);
            }
        }
        public string RouteToAlternate { get; set; }
    }
}
