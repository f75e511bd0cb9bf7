/*
 * Holds one no-upload configuration entry: optional aircraft types, flight and tail numbers,
 * departure and destination airports, weekdays and a date range. Equals compares every one of
 * these fields, with the two list fields going through SameItems, and GetIdentifier builds a text
 * key from the same fields.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.FlightNoUpload
{
    public class EFlightNoUpload : IEFlightNoUpload, IEquatable<EFlightNoUpload>, Identifiable<string>
    {
        public IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
        public string FlightNumber { get; set; }
        public string TailNumber { get; set; }
        public string DepartureAirportIdentifier { get; set; }
        public string DestinationAirportIdentifier { get; set; }
        public List<DayOfWeek> WeekDays { get; set; }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }

        public bool Equals(EFlightNoUpload other)
        {
            if (other == null)
                return false;
            return SameItems(TypeOfAircraft, other.TypeOfAircraft) &&
                    string.Equals(FlightNumber, other.FlightNumber) &&
                    string.Equals(TailNumber, other.TailNumber) &&
                    string.Equals(DepartureAirportIdentifier, other.DepartureAirportIdentifier) &&
                    string.Equals(DestinationAirportIdentifier, other.DestinationAirportIdentifier) &&
                    SameItems(WeekDays, other.WeekDays) &&
                    FromDate.Equals(other.FromDate) &&
                    ToDate.Equals(other.ToDate);
        }

        /// <summary>
        /// Two null sequences count as equal and exactly one null as unequal; otherwise order
        /// matters, so [Monday, Tuesday] differs from [Tuesday, Monday].
        /// </summary>
        private static bool SameItems<T>(IEnumerable<T> a, IEnumerable<T> b)
        {
            if (a == null || b == null)
                return a == null && b == null;
            return a.SequenceEqual(b);
        }

        public string GetIdentifier()
        {
            // Null aircraft or weekday lists add empty text, and a null date formats as an empty
            // string through Nullable<DateTime>.ToString().
            return string.Join(",", (TypeOfAircraft ?? Enumerable.Empty<IEAircraft>()).Select(a => a.GetIdentifier())) + ":" + FlightNumber + ":" + TailNumber + ":" + DepartureAirportIdentifier + ":" + DestinationAirportIdentifier + string.Join(",", WeekDays ?? new List<DayOfWeek>()) + ":" + FromDate.ToString() + ":" + ToDate.ToString() + ":";
        }
    }
}
