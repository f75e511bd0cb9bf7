using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.FlightNoUpload
{
    /// <summary>
    /// A rule naming flights that must not be uploaded; empty fields act as wildcards in the
    /// matcher.
    /// </summary>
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

        /// <summary>
        /// Compares every property, including the week days and the from and to dates.
        /// </summary>
        public bool Equals(EFlightNoUpload other)
        {
            if (other == null)
                return false;
            return TypeOfAircraft.Equals(other.TypeOfAircraft) &&
                    FlightNumber.Equals(other.FlightNumber) &&
                    TailNumber.Equals(other.TailNumber) &&
                    DepartureAirportIdentifier.Equals(other.DepartureAirportIdentifier) &&
                    DestinationAirportIdentifier.Equals(other.DestinationAirportIdentifier) &&
                    WeekDays.Equals(other.WeekDays) &&
                    FromDate.Equals(other.FromDate) &&
                    ToDate.Equals(other.ToDate);
        }

        /// <summary>
        /// No ':' is written between the destination and the week days, so those two values run
        /// together.
        /// </summary>
        public string GetIdentifier()
        {
            return TypeOfAircraft.ToString() + ":" + FlightNumber + ":" + TailNumber + ":" + DepartureAirportIdentifier + ":" + DestinationAirportIdentifier + WeekDays?.ToString() + ":" + FromDate.ToString() + ":" + ToDate.ToString() + ":";
        }
    }
}
