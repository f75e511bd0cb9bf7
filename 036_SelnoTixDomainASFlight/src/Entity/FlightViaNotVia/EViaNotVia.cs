/*
 * Describes a via/not-via entry: the departure and destination airports it applies to, and the
 * points a route must or must not pass. Equals compares all four collections through two helpers.
 * GetIdentifier builds a key by joining the same collections into one string.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.FlightViaNotVia
{
    public class EViaNotVia : IEViaNotVia, IEquatable<EViaNotVia>, Identifiable<string>
    {
        public List<string> DepartureAirportIdentifiers { get; set; }
        public List<string> DestinationAirportIdentifiers { get; set; }
        public string[] ViaPointIdentifiers { get; set; }
        public string[] NotViaPointIdentifiers { get; set; }
        #region IEquatable<EViaNotVia>
        /// <summary>
        /// A null other gives false; otherwise all four collections must match.
        /// </summary>
        public bool Equals(EViaNotVia other)
        {
            if (other != null)
            {                
                // Airport lists are compared by content in list order, and the point arrays are
                // compared element by element in order, with both null counting as equal.
                return CompareAll(DepartureAirportIdentifiers, other.DepartureAirportIdentifiers) &&
                    CompareAll(DestinationAirportIdentifiers, other.DestinationAirportIdentifiers) &&
                    ComparePoints(NotViaPointIdentifiers, other.NotViaPointIdentifiers) &&
                    ComparePoints(ViaPointIdentifiers, other.ViaPointIdentifiers);
            }
            return false;            
        }

        /// <summary>
        /// Order matters, and null equals only null. An empty array and a null array are unequal,
        /// and [P1, P2] differs from [P2, P1].
        /// </summary>
        private static bool ComparePoints(string[] points, string[] otherPoints)
        {
            if (points == null || otherPoints == null)
            {
                return points == null && otherPoints == null;
            }
            return points.SequenceEqual(otherPoints);
        }

        /// <summary>
        /// Lists are compared by reference first, then by count, then by the joined text from
        /// GetIdentifiers. Because the join skips null entries, [A, null] and [null, A] both give
        /// "A" and count as equal. [A, null] and [A, B] give "A" and "A;B" and differ.
        /// </summary>
        private bool CompareAll(List<string> airportIdentifiers, List<string> otherAirportIdentifiers)
        {            
            if (airportIdentifiers == null || otherAirportIdentifiers == null)
            {
                return (airportIdentifiers == null && otherAirportIdentifiers == null);
            }
            if (airportIdentifiers == otherAirportIdentifiers)
            {
                return true;
            }
            if (airportIdentifiers.Count != otherAirportIdentifiers.Count)
            {
                return false;
            }
                
            string myIdentifiers = GetIdentifiers(airportIdentifiers);
            string otherIdentifiers = GetIdentifiers(otherAirportIdentifiers);
            return myIdentifiers == otherIdentifiers;                                    
        }
        #endregion

        /// <summary>
        /// Returns an empty string for a null or empty list; otherwise joins the non-null entries
        /// with ';'. For example, [A, null, B] gives "A;B".
        /// </summary>
        private string GetIdentifiers(List<string> airportIdentifiers)
        {
            string identifiers = string.Empty;

            if (airportIdentifiers == null || airportIdentifiers.Any() == false)
            {
                return identifiers;
            }
            
            foreach (string identifier in airportIdentifiers)
            {
                if (identifier == null) continue;

                if (identifiers.Length == 0)
                {
                    identifiers = identifier;
                }
                else { identifiers += ";" + identifier; }                
            }
            return identifiers;
        }

        /// <summary>
        /// The four clauses are joined with no separator between them. For example, departure [A],
        /// destination [B], via [P1, P2] and an empty not-via array give "ABP1;P2". The airport
        /// lists may be null, but the point arrays may not, because string.Join throws
        /// ArgumentNullException on a null array.
        /// </summary>
        public string GetIdentifier()
        {
            string departureAirportClause = DepartureAirportIdentifiers == null ? string.Empty : GetIdentifiers(DepartureAirportIdentifiers);
            string destinationAirportClause = DestinationAirportIdentifiers == null ? string.Empty : GetIdentifiers(DestinationAirportIdentifiers);
            string viaPointClause = string.Join(";",ViaPointIdentifiers);
            string notViaPointClause = string.Join(";", NotViaPointIdentifiers);
            return departureAirportClause + destinationAirportClause + viaPointClause + notViaPointClause;
        }
    }
}
