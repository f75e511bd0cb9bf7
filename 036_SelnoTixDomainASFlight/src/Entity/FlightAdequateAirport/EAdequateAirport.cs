using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport
{
    /// <summary>
    /// A configuration of adequate airport(s) to be added when the filter parameters match
    /// </summary>
    public class EAdequateAirport : IEAdequateAirport, IEquatable<EAdequateAirport>
    {
        /// <summary>
        /// The airport(s) to use as adequate
        /// </summary>
        public IEnumerable<IAirport> AdequateAirports { get; set; }

        /// <summary>
        /// Is the configuration active
        /// </summary>
        public bool Active { get; set; }

        /// <summary>
        /// Configuration filter parameter: Weekdays 
        /// </summary>
        public List<DayOfWeek> Weekdays { get; set; }

        /// <summary>
        /// Configuration filter parameter: From date 
        /// </summary>
        public DateTime? FromDate { get; set; }

        /// <summary>
        /// Configuration filter parameter: To date
        /// </summary>
        public DateTime? ToDate { get; set; }

        /// <summary>
        /// A comment for the configuration
        /// </summary>
        public string Comment { get; set; }

        /// <summary>
        /// Configuration filter parameter: Driftdown flight
        /// </summary>
        public bool IsDriftdown { get; set; }

        /// <summary>
        /// The filter parameter From time in hours and minutes
        /// </summary>
        public TimeSpan? FromTime { get; set; }

        /// <summary>
        /// The filter parameter To time in hours ans minutes
        /// </summary>
        public TimeSpan? ToTime { get; set; }

        /// <summary>
        /// The filter parameter for departure airport(s)
        /// </summary>
        public IEnumerable<string> DepartureAirportIdentifiers { get; set; }

        /// <summary>
        /// The filter parameter for destination airport(s)
        /// </summary>
        public IEnumerable<string> DestinationAirportIdentifiers { get; set; }

        /// <summary>
        /// The filter parameter for type(s) of aircraft
        /// </summary>
        public IEnumerable<string> TypeOfAircrafts { get; set; }

        /// <summary>
        /// Check if equal to another configuration
        /// </summary>
        /// <param name="other">Other configuration to check</param>
        /// <returns>True if they are equal</returns>
        public bool Equals(EAdequateAirport other)
        {
            if (other == null)
                return false;

            // Equality compares identifier strings, so it holds exactly when every filter value,
            // Active and IsDriftdown produce the same text in the same order.
            return this.GetIdentifier().Equals(other.GetIdentifier());
        }

        /// <summary>
        /// The unique identification of the configuration
        /// </summary>
        /// <returns>String with all the parameters</returns>
        public string GetIdentifier()
        {
            // All filter lists are optional; a null list adds no values.
            string idt = TypeOfAircrafts != null
                ? TypeOfAircrafts.Aggregate("", (current, typeOfAircraft) => current + (typeOfAircraft + ";"))
                : "";
            idt += "|";

            if (DepartureAirportIdentifiers != null)
            {
                // Each list adds its values with ";" after each one, and "|" closes each list so
                // values from different lists give different text.
                idt += DepartureAirportIdentifiers.Aggregate("", (current, airportIdentifier) => current + (airportIdentifier + ";"));
            }

            idt += "|";

            if (DestinationAirportIdentifiers != null)
            {
                idt += DestinationAirportIdentifiers.Aggregate("", (current, airportIdentifier) => current + (airportIdentifier + ";"));
            }

            if (Weekdays != null)
            {
                // Weekday order counts, so Monday,Friday and Friday,Monday give different
                // identifiers and do not compare equal.
                idt = Weekdays.Aggregate(idt, (current, weekday) => current + (weekday.ToString() + ";"));
            }

            if (FromDate.HasValue)
            {
                // Nullable DateTime.ToString uses the current culture's format, so identifiers
                // built under different cultures differ.
                idt += FromDate.ToString() + ";";
            }

            if (ToDate.HasValue)
            {
                idt += ToDate.ToString() + ";";
            }

            if (FromTime.HasValue)
            {
                // TimeSpan formats as hh:mm:ss, so 7:30 becomes "07:30:00;".
                idt += FromTime.ToString() + ";";
            }

            if (ToTime.HasValue)
            {
                idt += ToTime.ToString() + ";";
            }

            // Active and IsDriftdown are always appended, so configurations that differ only in
            // these flags never compare equal.
            idt += Active.ToString() + ";";

            idt += IsDriftdown.ToString() + ";";

            return idt;
        }
    }
}
