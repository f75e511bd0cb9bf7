/*
 * Limits a great circle to the stretch between its two endpoints and tests whether two such arcs
 * cross. init runs the base setup, flags meridians and pole crossings, and orients non-meridian
 * arcs so they run eastwards from arc_point[0]. It then recomputes the normal and builds a
 * longitude range, a latitude range widened by the circle's peak or trough when the arc passes
 * them, and the arc length. intersectsArc rejects pairs with disjoint ranges and handles pairs of
 * meridian arcs by pole. Otherwise it asks the base class for the two circle crossings and accepts
 * one only if it lies on both arcs.
 */
using System;
using System.Linq;

namespace SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes
{
    using SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes;
    using SelnoTix.Utility.ASGeometry.Primitives.Angles;
    /// <summary>
    /// intersect_point is inherited, so the crossings from intersectsArc's base call stay there for
    /// IntersectionPoint.
    /// </summary>
    public class GreatCircleArc : GreatCircle
    {
        /// <summary>
        /// Set when the endpoint longitudes differ by exactly 180, so the arc runs over a pole.
        /// </summary>
        private bool crosses_pole = false;
        private LonRange lon_range;
        private LatRange lat_range;
        private double arc_length_rad;
        private double arc_length_deg;
        private Point tmp_pnt;
        /// <summary>
        /// Leaves init unrun. The base parameterless constructor puts both endpoints at latitude 0,
        /// longitude 0, and the ranges, normal and length keep their defaults.
        /// </summary>
        public GreatCircleArc()
        {
        }
        public GreatCircleArc(double given_lat0, double given_lon0, double given_lat1, double given_lon1) 
        {
            this.arc_point[0] = new Point(given_lat0, given_lon0, this.Radius);
            this.arc_point[1] = new Point(given_lat1, given_lon1, this.Radius);
            init();
        }

        /// <summary>
        /// Reads only the first two entries of each array.
        /// </summary>
        public GreatCircleArc(double[] given_lat, double[] given_lon) 
        {
            this.arc_point[0] = new Point(given_lat[0], given_lon[0], this.Radius);
            this.arc_point[1] = new Point(given_lat[1], given_lon[1], this.Radius);
            init();
        }

        public GreatCircleArc(ASGeometry.Coordinates.ASSphereCoord2D<double> start, ASGeometry.Coordinates.ASSphereCoord2D<double> end) 
        {
            this.arc_point[0] = new Point(start.Latitude, start.Longitude, this.Radius);
            this.arc_point[1] = new Point(end.Latitude, end.Longitude, this.Radius);
            init();
        }

        protected override void init()
        {
            // The base init checks the endpoints, derives a first normal and computes
            // inflection_point, which the latitude widening below reads.
            base.init();

            if (this.arc_point[0].Lon == this.arc_point[1].Lon)
            {
                is_meridian = true;
            }
            // Longitudes 180 apart put the endpoints on opposite halves of one meridian circle, so
            // the arc between them passes a pole, e.g. -170 and 10.
            if (this.arc_point[0].Lon == this.arc_point[1].Lon + 180 ||
                this.arc_point[0].Lon + 180 == this.arc_point[1].Lon)
            {
                is_meridian = true;
                crosses_pole = true;
            }


            // Meridian arcs keep their given order; they have no east-west extent to orient by.
            if (!is_meridian)
            {
                this.orientArc();
            }
            // a * x + b * y + c * z = 0
            // normal of a plane containing the great circle. because,
            // (a, b, c) . (x, y, z) = 0
            // and O(0, 0, 0) is the origin of the 3D cartesian coordinate
            // > e.g., http://mathworld.wolfram.com/Plane.html

            this.a = arc_point[0].Y * arc_point[1].Z - arc_point[1].Y * arc_point[0].Z;
            // The normal is rebuilt after orientArc, which may swap the endpoints and so reverse
            // the cross product's sign.
            this.b = arc_point[1].X * arc_point[0].Z - arc_point[0].X * arc_point[1].Z;
            this.c = arc_point[0].X * arc_point[1].Y - arc_point[1].X * arc_point[0].Y;

            // Built after orientation, so the range runs eastwards from arc_point[0]; e.g.
            // endpoints at 170 and -170 give [170, 190].
            this.lon_range = new LonRange(arc_point[0].Lon, arc_point[1].Lon);

            this.lat_range = new LatRange(this.arc_point[0].Lat, this.arc_point[1].Lat);


            // A non-meridian arc can climb past its endpoints' latitudes. If its longitude span
            // contains the peak's longitude, Max becomes the peak latitude. If it contains the
            // longitude 180 away, where the circle bottoms out at the negated peak latitude, Min
            // becomes that value. Example: an arc from (40, -10) to (40, 30) whose peak sits at
            // longitude 10 gets Max raised from 40 to the peak latitude.
            if (this.is_meridian == false)
            {
                // it is varying on Z
                if (this.lon_range.Contains(inflection_point.Lon))
                {
                    this.lat_range.Max = inflection_point.Lat;
                }
                if (this.lon_range.Contains(inflection_point.Lon - 180))
                {
                    this.lat_range.Min = -inflection_point.Lat;
                }
            }


            // Identical endpoints give length 0 without calling Acos.
            if (this.arc_point[0].Lat == this.arc_point[1].Lat && this.arc_point[0].Lon == this.arc_point[1].Lon)
            {
                arc_length_rad = 0;
            }
            else
            {
                // The endpoints become unit vectors (cos lat·cos lon, cos lat·sin lon, sin lat),
                // and the angle between them is the arc length in radians.
                double extra_tmp = ASAngle.ConvertDegree2Radian(this.arc_point[0].Lat, false);
                double lon1 = ASAngle.ConvertDegree2Radian(this.arc_point[0].Lon, false);
                double extra_tmp2 = ASAngle.ConvertDegree2Radian(this.arc_point[1].Lat, false);
                double lon2 = ASAngle.ConvertDegree2Radian(this.arc_point[1].Lon, false);
                double coslat1 = Math.Cos(extra_tmp);
                double coslat2 = Math.Cos(extra_tmp2);
                // Arc length is the acos of the dot product of the unit vectors; for nearly equal
                // points rounding can push the argument just past 1, so it is kept within [-1, 1].
                arc_length_rad = Math.Acos(Math.Max(-1.0, Math.Min(1.0, (coslat1 * Math.Cos(lon1) * coslat2 * Math.Cos(lon2)) +
                                              (coslat1 * Math.Sin(lon1) * coslat2 * Math.Sin(lon2)) +
                                              (Math.Sin(extra_tmp) * Math.Sin(extra_tmp2)))));
            }
            // Degrees are derived once here; setting ArcLengthRadian or ArcLengthDegree later does
            // not update the other.
            arc_length_deg = ASAngle.ConvertRadian2Degree(arc_length_rad, false);
        }

        /// <summary>
        /// The setters of these properties only replace the stored value; the endpoints and other
        /// fields are not recomputed.
        /// </summary>
        public bool CrossesPole
        {
            get
            {
                return crosses_pole;
            }
            set
            {
                crosses_pole = value;
            }
        }

        public LonRange LongitudeRange
        {
            get
            {
                return lon_range;
            }
            set
            {
                lon_range = value;
            }
        }

        public LatRange LatitudeRange
        {
            get
            {
                return lat_range;
            }
            set
            {
                lat_range = value;
            }
        }

        public double ArcLengthRadian
        {
            get
            {
                return arc_length_rad;
            }
            set
            {
                arc_length_rad = value;
            }
        }

        public double ArcLengthDegree
        {
            get
            {
                return arc_length_deg;
            }
            set
            {
                arc_length_deg = value;
            }
        }

        /// <summary>
        /// For a non-meridian arc, orientArc has made this the western end, so the arc runs
        /// eastwards from StartPos to EndPos.
        /// </summary>
        public ASGeometry.Coordinates.ASSphereCoord2D StartPos
        {
            get 
            {
                return new ASGeometry.Coordinates.ASSphereCoord2D(arc_point[0].Lat , arc_point[0].Lon);
            }
        }
        public ASGeometry.Coordinates.ASSphereCoord2D EndPos
        {
            get
            {
                return new ASGeometry.Coordinates.ASSphereCoord2D(arc_point[1].Lat, arc_point[1].Lon);
            }
        }
        /// <summary>
        /// Checks run cheapest first: null, then the same instance (Equals is not overridden in
        /// these classes, so this is reference equality), then range overlap, before the
        /// trigonometry in IntersectsGreatCircle.
        /// </summary>
        public bool intersectsArc(GreatCircleArc other)
        {
            if (other == null)
            {
                return false;
            }
            else
            if (this.Equals(other))
            {
                return true;
            }
            // A crossing would have to lie inside both arcs' ranges, so disjoint longitude or
            // latitude ranges rule one out.
            if (!this.lon_range.Overlaps(other.lon_range))
            {
                return false;
            }
            if (!this.lat_range.Overlaps(other.lat_range))
            {
                return false;
            }

            // Here two meridian arcs meet only at a shared pole; if either does not cross a pole,
            // the pair is reported as not crossing.
            if (this.is_meridian && other.is_meridian)
            {
                // Two arcs that both pass over a pole meet there when the sums of their endpoint
                // latitudes have the same sign, i.e. they pass over the same pole.
                if (( this.arc_point[0].Lon == this.arc_point[1].Lon + 180 ||
                      this.arc_point[0].Lon + 180 == this.arc_point[1].Lon ) &&
                    ( other.arc_point[0].Lon == other.arc_point[1].Lon + 180 ||
                      other.arc_point[0].Lon + 180 == other.arc_point[1].Lon))
                {
                    if ((this.arc_point[0].Lat + this.arc_point[1].Lat >= 0 && other.arc_point[0].Lat + other.arc_point[1].Lat >= 0) ||
                        this.arc_point[0].Lat + this.arc_point[1].Lat <= 0 && other.arc_point[0].Lat + other.arc_point[1].Lat <= 0)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                return false;

            }
            else
            if (!this.IntersectsGreatCircle(other))
            {
                return false;
            }
            else
            if (is_meridian == true)
            {
                if (Math.Min(this.arc_point[0].Lat, this.arc_point[1].Lat) <= intersect_point[0].Lat &&
                    Math.Max(this.arc_point[0].Lat, this.arc_point[1].Lat) >= intersect_point[0].Lat)
                {
                    ASGeometry.Coordinates.ASSphereCoord2D<double> tmp = new ASGeometry.Coordinates.ASSphereCoord2D<double>(intersect_point[0].Lat, intersect_point[0].Lon);
                    return true;
                }
                else
                if (Math.Min(this.arc_point[0].Lat, this.arc_point[1].Lat) <= intersect_point[1].Lat &&
                    Math.Max(this.arc_point[0].Lat, this.arc_point[1].Lat) >= intersect_point[1].Lat)
                {
                    ASGeometry.Coordinates.ASSphereCoord2D<double> tmp = new ASGeometry.Coordinates.ASSphereCoord2D<double>(intersect_point[1].Lat, intersect_point[1].Lon);
                    return true;
                }
                else
                if (Math.Abs(other.arc_point[0].Lat) == 90 || Math.Abs(other.arc_point[1].Lat) == 90)
                {
                    return true;
                }
            }
            else
            if (other.is_meridian == true)
            {
                if (Math.Min(other.arc_point[0].Lat, other.arc_point[1].Lat) <= intersect_point[0].Lat &&
                    Math.Max(other.arc_point[0].Lat, other.arc_point[1].Lat) >= intersect_point[0].Lat)
                {
                    ASGeometry.Coordinates.ASSphereCoord2D<double> tmp = new ASGeometry.Coordinates.ASSphereCoord2D<double>(intersect_point[0].Lat, intersect_point[0].Lon);
                    return true;
                }
                else
                if (Math.Min(other.arc_point[0].Lat, other.arc_point[1].Lat) <= intersect_point[1].Lat &&
                    Math.Max(other.arc_point[0].Lat, other.arc_point[1].Lat) >= intersect_point[1].Lat)
                {
                    ASGeometry.Coordinates.ASSphereCoord2D<double> tmp = new ASGeometry.Coordinates.ASSphereCoord2D<double>(intersect_point[1].Lat, intersect_point[1].Lon);
                    return true;
                }
            }

            // A pair involving a meridian arc that failed the latitude tests does not cross.
            if (is_meridian == true ||
                other.is_meridian == true)
            {
                return false;
            }

            // A non-meridian great circle passes each longitude once, so a crossing whose
            // longitude lies inside both arcs' longitude ranges lies on both arcs.
            if (lon_range.Contains(intersect_point[0].Lon) &&
                other.lon_range.Contains(intersect_point[0].Lon))
            {
                ASGeometry.Coordinates.ASSphereCoord2D<double> tmp = new ASGeometry.Coordinates.ASSphereCoord2D<double>(intersect_point[0].Lat, intersect_point[0].Lon);
                return true;
            }
            if (lon_range.Contains(intersect_point[1].Lon) &&
                other.lon_range.Contains(intersect_point[1].Lon))
            {
                ASGeometry.Coordinates.ASSphereCoord2D<double> tmp = new ASGeometry.Coordinates.ASSphereCoord2D<double>(intersect_point[1].Lat, intersect_point[1].Lon);
                return true;
            }
            return false;
        }
        /// <summary>
        /// Puts the endpoints in eastward order with a span under 180 degrees, swapping them when
        /// needed. Trace for -170 then 170: both are shifted by 360 to 190 and 530, then swapped
        /// because the gap of 340 exceeds 180. The new end, 190, becomes 550, and normalising gives
        /// 170 then -170, an arc crossing longitude 180 eastwards.
        /// </summary>
        private void orientArc()
        {
            // NaN longitudes are left as they are, since every comparison below would be false for
            // them.
            if (double.IsNaN(arc_point[0].Lon) || double.IsNaN(arc_point[1].Lon))
            {
                return;
            }

            this.arc_point[0].Lon = normaliseLongitude(arc_point[0].Lon);
            this.arc_point[1].Lon = normaliseLongitude(arc_point[1].Lon);

            // Adding 360 to both keeps their difference while making both non-negative when either
            // was negative.
            if (arc_point[0].Lon < 0 || arc_point[1].Lon < 0)
            {
                arc_point[0].Lon = arc_point[0].Lon + 360;
                arc_point[1].Lon = arc_point[1].Lon + 360;
            }

            if (this.arc_point[0].Lon < this.arc_point[1].Lon &&
                 (this.arc_point[1].Lon - this.arc_point[0].Lon) > 180)
            {
                this.tmp_pnt = this.arc_point[0];
                this.arc_point[0] = this.arc_point[1];
                this.arc_point[1] = this.tmp_pnt;
            }
            if (this.arc_point[0].Lon > this.arc_point[1].Lon &&
                (this.arc_point[0].Lon - this.arc_point[1].Lon) > 180)
            {
                this.arc_point[1].Lon = this.arc_point[1].Lon + 360;
            }
            // A gap under 180 with the first longitude larger means the points are listed east to
            // west, so they are swapped; e.g. 30 then 10 becomes 10 then 30.
            if (this.arc_point[0].Lon > this.arc_point[1].Lon &&
                (this.arc_point[0].Lon - this.arc_point[1].Lon) < 180)
            {
                this.tmp_pnt = this.arc_point[0];
                this.arc_point[0] = this.arc_point[1];
                this.arc_point[1] = this.tmp_pnt;
            }

            // Brings the shifted values back into [-180, 180].
            this.arc_point[0].Lon = normaliseLongitude(arc_point[0].Lon);
            this.arc_point[1].Lon = normaliseLongitude(arc_point[1].Lon);
        }
    }
}
