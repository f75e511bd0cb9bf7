/*
 * Holds an index configuration that applies to a set of aircraft types and a tail number, with a
 * weight unit and three numbers named ReferencePoint, DividedBy and Add. Equality and the
 * identifier string both use all six properties, and EIndexMatcher picks these entries for a
 * flight.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.Index
{
    public class EIndex : IEIndex, IEquatable<EIndex>, Identifiable<string>
    {
        public IEnumerable<string> TypeOfAircrafts { get; set; }
        public string TailNumber { get; set; }
        public string WeightUnit { get; set; }
        public double ReferencePoint { get; set; }
        public double DividedBy { get; set; }
        public double Add { get; set; }

        /// <summary>
        /// The doubles are compared exactly, so values that differ only by rounding are unequal.
        /// TypeOfAircrafts, TailNumber and WeightUnit must be non-null on this instance.
        /// </summary>
        public bool Equals(EIndex other)
        {
            // TypeOfAircrafts is compared item by item, so two separate collections
            // with the same items are equal.
            if (
                TypeOfAircrafts.SequenceEqual(other.TypeOfAircrafts) &&
                TailNumber.Equals(other.TailNumber) &&
                WeightUnit.Equals(other.WeightUnit) &&
                ReferencePoint.Equals(other.ReferencePoint) &&
                DividedBy.Equals(other.DividedBy) &&
                Add.Equals(other.Add) )
            {
                return true;
            }

            return false;
        }

        public string GetIdentifier()
        {
            // Each type is followed by ";". Types X and Y, tail T, unit kg, and numbers 10, 2 and
            // 3 give "X;Y;:T:kg:10:2:3:". The numbers use current-culture ToString, so decimal
            // separators can differ between machines.
            var aircraftTypes = TypeOfAircrafts.Aggregate(
                "",
                (current, ac) => current + ac + ";"
                );
            // The weight unit is part of the identifier; the tail number appears once.
            return aircraftTypes + ":" + TailNumber + ":" + WeightUnit + ":" + ReferencePoint.ToString() + ":" + DividedBy.ToString() + ":"
                + Add.ToString() + ":";
        }
    }
}
