/*
 * Holds an email address, subject and body together with the flight criteria they belong to: crew
 * member, tail numbers, flight number, departure and destination airports, weekdays and a from/to
 * time. Equals compares the criteria and the three email fields, and it treats a null collection
 * as equal only to null. GetIdentifier joins only the criteria into a colon-separated key. So two
 * instances with the same identifier can still be unequal when their address, subject or body
 * differ.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Email
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.NavigationDatabase.Interfaces;

    public class EEmail : IEEmail, IEquatable<EEmail>, Identifiable<string>
    {
        public string DepartureAirportIdentifier { get; set; }

        public string DestinationAirportIdentifier { get; set; }

        public string EmailBody { get; set; }

        public string EmailAddress { get; set; }

        public string EmailSubject { get; set; }

        public string FlightNumber { get; set; }

        public DateTime? FromTime { get; set; }

        /// <summary>
        /// Equals compares these with SequenceEqual, so the same tail numbers in a different order
        /// make two instances unequal; they also appear in that order in the identifier.
        /// </summary>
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

        /// <summary>
        /// The three NotUsed strings take no part in equality.
        /// </summary>
        public bool Equals(EEmail other)
        {
            // Null fields are handled. TailNumber and Weekdays are compared by their contents.
            if (other == null)
            {
                return false;
            }

            // Nullable FromTime and ToTime are equal when both are null or both hold the same
            // value; the static string.Equals also treats two nulls as equal.
            return string.Equals(CrewMemberID, other.CrewMemberID) && SameSequence(TailNumber, other.TailNumber)
                                                           && string.Equals(FlightNumber, other.FlightNumber)
                                                           && string.Equals(DepartureAirportIdentifier,
                                                               other.DepartureAirportIdentifier)
                                                           && string.Equals(DestinationAirportIdentifier,
                                                               other.DestinationAirportIdentifier)
                                                           && SameSequence(Weekdays, other.Weekdays)
                                                           && FromTime.Equals(other.FromTime)
                                                           && ToTime.Equals(other.ToTime) && string.Equals(EmailAddress, other.EmailAddress)
                                                           && string.Equals(EmailSubject, other.EmailSubject)
                                                           && string.Equals(EmailBody, other.EmailBody);
        }

        private static bool SameSequence<T>(IEnumerable<T> a, IEnumerable<T> b)
        {
            // Example: null and null give true, while null and an empty list give false, so an
            // unset collection differs from an empty one.
            if (a == null || b == null)
            {
                return a == null && b == null;
            }

            return a.SequenceEqual(b);
        }

        private static string JoinItems<T>(IEnumerable<T> items)
        {
            // A null and an empty collection both give an empty string, so the identifier does not
            // tell them apart although Equals does; tail numbers A and B give "A,B".
            return items == null ? string.Empty : string.Join(",", items);
        }

        /// <summary>
        /// The email address, subject and body are left out. Each DateTime is turned into text in
        /// the current culture's default format, and a null time gives an empty field. The key
        /// always ends with a colon.
        /// </summary>
        public string GetIdentifier()
        {
            // TailNumber and Weekdays are added by their items, so rules differing in them get
            // different identifiers; null collections are added as empty.
            return CrewMemberID + ":" + JoinItems(TailNumber) + ":" + FlightNumber + ":" + DepartureAirportIdentifier + ":"
                   + DestinationAirportIdentifier + ":" + JoinItems(Weekdays) + ":" + FromTime + ":" + ToTime + ":";
        }
    }
}
