using System;

namespace SelnoTix.Geography.Calculations
{
    public static class GreatCircleDistance
    {
        /// <summary>
        /// Distance along the great circle on a sphere of the given radius, in the radius' unit
        /// (callers pass 3440.0648 to get nautical miles). Haversine form, exact also for close
        /// points.
        /// </summary>
        public static double CalculateSpherical(IPosition from, IPosition to, double radius)
        {
            double lat1 = ToRadians(from.Latitude);
            double lat2 = ToRadians(to.Latitude);
            double sinDLat = Math.Sin((lat2 - lat1) / 2);
            double sinDLon = Math.Sin(ToRadians(to.Longitude - from.Longitude) / 2);
            double a = sinDLat * sinDLat + Math.Cos(lat1) * Math.Cos(lat2) * sinDLon * sinDLon;
            return 2 * radius * Math.Asin(Math.Min(1, Math.Sqrt(a)));
        }

        internal static double ToRadians(double degrees)
        {
            return degrees * Math.PI / 180;
        }
    }
}
