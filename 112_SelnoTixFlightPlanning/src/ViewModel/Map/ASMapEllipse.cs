/*
 * Describes an ellipse to draw on the map. Callers set RealCenterPoint, Height and Width, then
 * SetCenterPoint fixes the displayed centre, and Boundary lazily turns the ellipse into a polygon
 * of map locations. Both steps add 360 to negative longitudes when the shape or its parent crosses
 * the 180° meridian, so all points lie in one continuous longitude range. Stroke and Fill are
 * frozen when assigned.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.GeoUtils;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASGeometry.Shapes.Surface_shapes;
using System.Windows.Media;
using Telerik.Windows.Controls.Map;

namespace SelnoTix.FlightPlanning.ViewModel.Map
{
    public class ASMapEllipse : ASMapitem
    {
        private Brush m_Stroke;
        private Brush m_Fill;
        private LocationCollection m_Boundary;

        public string Name { get; set; }
        public ISphericalCoordinate RealCenterPoint { get; set; }
        public bool ParentIsCrossing180MeridianLine { get; set; }

        public Location CenterPoint { get; private set; }
        public double Height { get; set; }
        public double Width { get; set; }
        public double StrokeThickness { get; set; }

        /// <summary>
        /// Stores the crossing flag for Boundary to reuse, so call this before Boundary is first
        /// read. Example: longitude -175 with isCrossing180 true becomes 185; with false it stays
        /// -175.
        /// </summary>
        public void SetCenterPoint(bool isCrossing180)
        {
            ParentIsCrossing180MeridianLine = isCrossing180;

            if(isCrossing180 &&  RealCenterPoint.Longitude <0)
            {
                CenterPoint = new Location(RealCenterPoint.Latitude, RealCenterPoint.Longitude + 360);
            }
            else
            {
                CenterPoint = new Location(RealCenterPoint.Latitude, RealCenterPoint.Longitude);
            }
        }

        public Brush Stroke
        {
            get
            {
                return m_Stroke;
            }
            set
            {
                m_Stroke = value;
                // Freezing makes the brush read-only, and any later change to this brush instance
                // throws, so assign a new brush instead.
                m_Stroke.Freeze();
            }
        }
        public Brush Fill
        {
            get
            {
                return m_Fill;
            }
            set
            {
                m_Fill = value;
                m_Fill.Freeze();
            }
        }
        public string StrokeDashArray { get; set; }

        public LocationCollection Boundary
        {
            get
            {
                // Computed once and cached; changing Height, Width, RealCenterPoint or the
                // crossing flag afterwards does not rebuild it.
                if (m_Boundary == null)
                {
                    var groundEllipse = new ASEllipse(new ASPoint(RealCenterPoint), Height/2, Width/2);

                    var polygonizedEllipse = groundEllipse.CreateApproximationPolygon(60);
                    var shape = polygonizedEllipse.Boundary;
                    m_Boundary = new LocationCollection();
                    bool iscrossing180 = GeoUtils.IsCrossing180MeridianLine(shape);
                    foreach (ASPoint item in shape)
                    {
                        double longitude = item.SpherePos2D.Longitude;
                        double latitude = item.SpherePos2D.Latitude;
                        // Shifts when either this polygon or its parent spans the 180° line. For
                        // example, -179 becomes 181, next to a vertex at 179, so the outline is
                        // not drawn across the whole map.
                        if (iscrossing180 || ParentIsCrossing180MeridianLine)
                        {
                            if (item.SpherePos2D.Longitude < 0)
                            {
                                longitude += 360;
                            }
                        }
                        m_Boundary.Add(new Location()
                        {
                            Longitude = longitude,
                            Latitude = latitude
                        });
                    }
                }
                return m_Boundary;
            }
        }
    }
}
