/*
 * Describes a configured set of en-route alternate airports and the flight criteria under which it
 * applies, with separate date and time-of-day bounds that can be combined into full date-times.
 */
namespace SelnoTix.Domain.ASFlight.Entity.EnRouteAlternate
{
    using System;
    using System.Collections.Generic;
    using global::ASInterfaces.ManagerInterfaces;
    using Domain.ASFlight.Mediator;
    using Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.NavigationDatabase.Interfaces;

    public class EEnRouteAlternate : IEEnRouteAlternateProposal
    {
        /// <summary>
        /// Gets or sets the alternate airports.
        /// </summary>
        /// <value>The alternate airports.</value>
        public IEnumerable<IAirport> AlternateAirports { get; set; }

        public bool IsActive { get; set; }
        public IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
        public string FltNumber { get; set; }
        public List<DayOfWeek> Weekdays { get; set; }
        public TimeSpan? FromTime { get; set; }
        public TimeSpan? ToTime { get; set; }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }
        /// <summary>
        /// A null FromDate gives null whatever FromTime holds, and a null FromTime gives FromDate
        /// unchanged. Otherwise the time is added to the date, so a date at midnight plus 06:30
        /// gives 06:30 on that day. ToDateTime follows the same rule.
        /// </summary>
        public DateTime? FromDateTime => FromTime == null
            ? FromDate
            : FromDate?.Add(FromTime.Value);
        public DateTime? ToDateTime => ToTime == null
            ? ToDate
            : ToDate?.Add(ToTime.Value);

        public string Comments { get; set; }
    }
}
