using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.GeoUtils.SpatialExtensions;

namespace SelnoTix.Utility.ASGeometry.GeoUtils
{
    /// <summary>
    /// Calculates crossings that could problem in geo calculations
    /// CalcGreatCircleLine is calculated in Degree not in decimals
    /// </summary>
    public class CrossingCalculator
    {
        /// <summary>
        /// Both points are read as longitude and latitude in degrees.
        /// </summary>
        public static bool IsGreatCircleLineCrossing180(ISphericalCoordinate fromPosition,
            ISphericalCoordinate toPosition)
        {
            return IsGreatCircleLineCrossingMeridian(fromPosition, toPosition, 180);
        }

        public static bool IsGreatCircleLineCrossingMeridian(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition, double meridianLongitude)
        {
            // slightly shorten the test line's length, in order to not catch results along the poles as crossings
            var meridianLineStart = new ASSphereCoord2D(89.9, meridianLongitude);
            var meridianLineEnd = new ASSphereCoord2D(-89.9, meridianLongitude);

            // A null line, or SqlBoolean.Null, gives false, because the result must be exactly
            // true.
            return fromPosition
                .GetSpatialLineTo(toPosition)
                ?.STIntersects(
                    meridianLineStart.GetSpatialLineTo(meridianLineEnd))
                .IsTrue == true;
        }
    }
}
