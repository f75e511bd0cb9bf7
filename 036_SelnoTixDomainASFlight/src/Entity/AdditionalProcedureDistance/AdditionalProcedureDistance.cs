/*
 * Holds a distance value for one combination of airport, procedure, runway and point, and builds
 * equality, hashing and a string identifier from those four keys.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Entity.AdditionalProcedureDistance
{
    public class AdditionalProcedureDistance : IAdditionalProcedureDistance, IEquatable<AdditionalProcedureDistance>, Identifiable<string>
    {
        /// <summary>
        /// Distance is left out, so two entries for the same airport, procedure, runway and point
        /// are equal whatever their distances.
        /// </summary>
        public bool Equals(AdditionalProcedureDistance other)
        {
            return other != null &&
                   Equals(Airport, other.Airport) &&
                   Equals(ProcedureIdentifier, other.ProcedureIdentifier) && 
                   Equals(Runway, other.Runway) &&
                   Equals(PointIdentifier, other.PointIdentifier);
        }

        /// <summary>
        /// Mixes the same four fields Equals compares, so equal instances hash alike; a null field
        /// contributes 0, and unchecked lets the multiply by 397 wrap on overflow instead of
        /// throwing.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                int hash = Airport != null ? Airport.GetHashCode() : 0;
                hash = (hash * 397) ^ (ProcedureIdentifier != null ? ProcedureIdentifier.GetHashCode() : 0);
                hash = (hash * 397) ^ (Runway != null ? Runway.GetHashCode() : 0);
                hash = (hash * 397) ^ (PointIdentifier != null ? PointIdentifier.GetHashCode() : 0);
                return hash;
            }
        }

        public string GetIdentifier()
        {
            // Concatenates with no separator, and a null Airport, Runway or string part adds
            // nothing; e.g. airport ABC, procedure X1, no runway and point P give ABCX1P.
            return (Airport == null ? "" : Airport.Identifier) + ProcedureIdentifier + (Runway == null ? "" : Runway.Identifier) + PointIdentifier;
        }

        public IAirport Airport { get; set; }
        public string ProcedureIdentifier { get; set;}
        public IRunway Runway { get; set; }
        public string PointIdentifier { get; set; }
        public double Distance { get; set; }
    }
}
