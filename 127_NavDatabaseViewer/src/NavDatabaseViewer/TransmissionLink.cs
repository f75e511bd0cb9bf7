/*
 * Describes a line between two map locations, with a midpoint and an angle that can be used to
 * place a direction marker. Both are computed in Mercator logical coordinates, so they follow the
 * flat map rather than the globe.
 */
using System;
using Telerik.Windows.Controls.Map;
using Point = System.Windows.Point;

namespace NavDatabaseViewer
{
    public class TransmissionLink
    {
        #region Static

        private static readonly MercatorProjection Projection = new MercatorProjection();
        #endregion

        #region Public Properties
        public Location Point1 { get; set; }
        public Location Point2 { get; set; }
        public Location DirectionLocation { get; set; }
        public double DirectionAngle { get; set; }
        #endregion

        #region Constructor
        public TransmissionLink(Location location1, Location location2)
        {
            Point1 = location1;
            Point2 = location2;

            Point p1 = Projection.GeographicToLogical(location1);
            Point p2 = Projection.GeographicToLogical(location2);

            // Angle in degrees of the vector from p2 to p1, minus 90. For example, p1 directly to
            // the right of p2 gives atan2(0, positive) = 0, so the angle is -90.
            DirectionAngle = Math.Atan2(p1.Y - p2.Y, p1.X - p2.X) * 180 / Math.PI - 90;
            Point middlePoint = new Point(
                (p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2);
            // The midpoint is taken in projected space and then converted back to a geographic
            // Location.
            DirectionLocation = Projection.LogicalToGeographic(middlePoint);
        }
        #endregion
    }
}
