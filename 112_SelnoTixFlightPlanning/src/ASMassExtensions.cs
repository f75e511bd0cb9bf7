/*
 * Compares two masses in whole pounds, treating two nulls as equal and values up to one pound
 * apart as equal.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using System;

namespace SelnoTix.FlightPlanning
{
    internal static class ASMassExtensions
    {
        public static bool IsIntegerEqual(this ASMass mass, ASMass other)
        {
            if (mass == null && other == null)
            {
                return true;
            }
            if (mass == null || other == null)
            {
                return false;
            }
            int massInPounds = (int)mass.In<Pound>(0);
            int otherInPounds = (int)other.In<Pound>(0);
            // Example: 100 and 101 pounds pass, 100 and 102 fail.
            return Math.Abs(massInPounds - otherInPounds) <= 1;
        }
    }
}
