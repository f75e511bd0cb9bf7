/*
 * Decides whether two navigation points count as the same point.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.NavigationDatabase.Route
{
    public static class NavigationUtility
    {
        /// <summary>
        /// The checks run in order: same reference, then equal Identifier, then longitude and
        /// latitude each within 1e-8. Because of this, two points with equal identifiers match even
        /// when their positions differ.
        /// </summary>
        public static Boolean PointsMatch(IPoint p1, IPoint p2)
        {
            // Compare object identity by reference
            if (p1 == p2) return true;

            // Compare Identifiers
            if ( p1.Identifier == p2.Identifier) return true;

            // Compare positions
            if ((Math.Abs(p1.Position.Longitude - p2.Position.Longitude) < 1e-8)
                && (Math.Abs(p1.Position.Latitude - p2.Position.Latitude) < 1e-8))
                return true;
            return false;
        }

    }
}
