using System;

namespace SelnoTix.Geography.Calculations
{
    public static class Destination
    {
        /// <summary>
        /// The mean earth radius in nautical miles (6371 km / 1.852).
        /// </summary>
        private const double EarthRadiusNm = 3440.0647948164146;

        /// <summary>
        /// The point reached from start after distance nautical miles along the great circle
        /// leaving at bearing degrees (true, clockwise from north). Longitude comes back in
        /// -180..180.
        /// </summary>
        public static IPosition Offset(IPosition start, double distance, double bearing)
        {
            double lat1 = GreatCircleDistance.ToRadians(start.Latitude);
            double lon1 = GreatCircleDistance.ToRadians(start.Longitude);
            double course = GreatCircleDistance.ToRadians(bearing);
            double angle = distance / EarthRadiusNm;

            double lat2 = Math.Asin(Math.Sin(lat1) * Math.Cos(angle) + Math.Cos(lat1) * Math.Sin(angle) * Math.Cos(course));
            double lon2 = lon1 + Math.Atan2(Math.Sin(course) * Math.Sin(angle) * Math.Cos(lat1), Math.Cos(angle) - Math.Sin(lat1) * Math.Sin(lat2));

            double longitude = (lon2 * 180 / Math.PI + 540) % 360 - 180;
            return new Position { Latitude = lat2 * 180 / Math.PI, Longitude = longitude };
        }
    }
}
