namespace SelnoTix.Domain.ASFlight.Entity.Email
{
    using System;
    using System.Collections.Generic;

    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.NavigationDatabase.Interfaces;

    /// <summary>
    /// An e-mail rule keyed by crew member, tail numbers, flight number, route and time window.
    /// </summary>
    public class EEmail : IEEmail, IEquatable<EEmail>, Identifiable<string>
    {
        public string DepartureAirportIdentifier { get; set; }

        public string DestinationAirportIdentifier { get; set; }

        public string EmailBody { get; set; }

        public string EmailAddress { get; set; }

        public string EmailSubject { get; set; }

        public string FlightNumber { get; set; }

        public DateTime? FromTime { get; set; }

        public IEnumerable<string> TailNumber { get; set; }

        public DateTime? ToTime { get; set; }

        public List<DayOfWeek> Weekdays { get; set; }

        public string CrewMemberID { get; set; }

        /// <summary>
        /// Is not used.
        /// </summary>
        public string ToDateNotUsed { get; set; }

        /// <summary>
        /// Is not used.
        /// </summary>
        public string Num9NotUsed { get; set; }

        /// <summary>
        /// Is not used.
        /// </summary>
        public string Num10NotUsed { get; set; }

        public bool Equals(EEmail other)
        {
            // Throws on a null argument or any null string or sequence field. TailNumber and
            // Weekdays are compared by reference, so two separate but equal collections count as
            // different.
            return CrewMemberID.Equals(other.CrewMemberID) && TailNumber.Equals(other.TailNumber)
                                                           && FlightNumber.Equals(other.FlightNumber)
                                                           && DepartureAirportIdentifier.Equals(
                                                               other.DepartureAirportIdentifier)
                                                           && DestinationAirportIdentifier.Equals(
                                                               other.DestinationAirportIdentifier)
                                                           && Weekdays == other.Weekdays
                                                           && FromTime.Equals(other.FromTime)
                                                           && ToTime.Equals(other.ToTime) && EmailAddress.Equals(other.EmailAddress)
                                                           && EmailSubject.Equals(other.EmailSubject)
                                                           && EmailBody.Equals(other.EmailBody);
        }

        public string GetIdentifier()
        {
            // Weekdays is added without a separator and by its ToString, which shows the list type
            // rather than the days, so rules differing only in weekdays get the same identifier; a
            // null Weekdays throws.
            return CrewMemberID + ":" + TailNumber + ":" + FlightNumber + ":" + DepartureAirportIdentifier + ":"
                   + DestinationAirportIdentifier + Weekdays.ToString() + ":" + FromTime + ":" + ToTime + ":";
        }
    }
}
