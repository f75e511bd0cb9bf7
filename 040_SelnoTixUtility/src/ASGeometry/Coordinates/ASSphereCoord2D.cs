using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Angle;
using SelnoTix.Utility.ASGeometry.Distance;
using SelnoTix.Utility.ASGeometry.Formating;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SelnoTix.Utility.ASGeometry.Coordinates
{
    [Serializable]
    public class ASSphereCoord2D<Type> : ICoordinate, ISphericalCoordinate, IEqualityComparer<ISphericalCoordinate> where Type : struct
    {
        /// <summary>
        /// Multiplies the degree values in CalculateGCIntermediatePoint before they go to Sin, Cos
        /// and Acos; that method converts its result back with 180 / Math.PI.
        /// </summary>
        private static readonly double s_pihalfdegree = 0.017453292519943295;

        protected Type m_Latitude;

        protected Type m_Longitude;

        /// <summary>
        /// Built with the parameterless constructor, so it holds default(Type) and zero radian
        /// caches; OrigoCoordinate returns this one shared instance.
        /// </summary>
        private static ASSphereCoord2D<Type> s_Origo = new ASSphereCoord2D<Type>();

        /// <summary>
        /// The cached radian values must follow m_Longitude and m_Latitude; every write through
        /// Lat, Lon and the TypeSafe and AsDouble setters refreshes them.
        /// </summary>
        private double m_CachedLonRadian;

        private double m_CachedLatRadian;

        /// <summary>
        /// An instance field despite its prefix; the bearing-based offset and the equirectangular
        /// distance both scale by it, so both work in nautical miles.
        /// </summary>
        private readonly double s_EarthRadiusInNM = 3440.0647948;

        /// <summary>
        /// Lets getCoord choose per axis how two values are combined, for example Math.Min or
        /// Math.Max.
        /// </summary>
        private delegate double NumberSelector(double x1, double x2);

        /// <summary>
        /// A call with no arguments binds to the parameterless constructor below and not to this
        /// one, because C# prefers the candidate without optional parameters.
        /// </summary>
        public ASSphereCoord2D(Type lat = default, Type lon = default)
        {
            m_Latitude = lat;
            m_Longitude = lon;
            // These radian caches are filled here and refreshed by Lat and Lon, through which the
            // other setters go.
            m_CachedLatRadian = Latitude * (Math.PI / 180);
            m_CachedLonRadian = Longitude * (Math.PI / 180);            
        }

        /// <summary>
        /// Leaves the radian caches at their initial 0, which matches the coordinate only while
        /// default(Type) converts to 0.
        /// </summary>
        public ASSphereCoord2D()
        {
            m_Latitude = default(Type);
            m_Longitude = default(Type);
        }

        public bool Is3DCoordinate => false;               
        public bool IsCartesian => false;
        public bool IsSpherical => true;
        public ICoordinate OrigoCoordinate => s_Origo;

        /// <summary>
        /// Math.Sign(0) is 0, so a latitude of exactly zero is shown as 'N'; the same holds for 'E'
        /// below.
        /// </summary>
        public char LatitudeSymbol => (Math.Sign(Latitude) >= 0 ? 'N' : 'S');

        /// <summary>
        /// The cast truncates toward zero. For 12.5125, degrees are 12, minutes (int)(60 * 0.5125)
        /// = 30, and seconds 3600 * (0.5125 - 12/12... ) = 3600 * 0.0125 = 45. A negative value
        /// gives negative parts, which ToGradString turns positive with Math.Abs.
        /// </summary>
        public int LatitudeDegrees => (int)Latitude;

        public int LatitudeMinutes => (int)(60d * (Latitude - LatitudeDegrees));

        public double LatitudeSeconds => 3600d * (Latitude - LatitudeDegrees - LatitudeMinutes / 60d);

        public char LongitudeSymbol => (Math.Sign(Longitude) >= 0 ? 'E' : 'W');

        public int LongitudeDegrees => (int)Longitude;

        public int LongitudeMinutes => (int)(60d * (Longitude - LongitudeDegrees));

        public double LongitudeSeconds => 3600d * (Longitude - LongitudeDegrees - LongitudeMinutes / 60d);       

        /// <summary>
        /// Both vectors carry latitude in X and longitude in Y, the order the methods below expect
        /// from other coordinates; Z is always 0 here.
        /// </summary>
        public ASVector3 Vector3D => new ASVector3(Latitude, Longitude, 0);

        public ASVector2 Vector2D => new ASVector2(Latitude, Longitude);


        public ICoordinate As2DCoordinate => this;

        public Type Lat
        {
            get { return m_Latitude; }
            // The field is assigned before the cache because Latitude reads m_Latitude; reversing
            // the order would cache the old value.
            set { m_Latitude = value; m_CachedLatRadian = Latitude * (Math.PI / 180); }
        }

        public Type Lon
        {
            get { return m_Longitude; }
            set { m_Longitude = value; m_CachedLonRadian = Longitude * (Math.PI / 180); }
        }

        /// <summary>
        /// Convert.ToInt64 on a double rounds to the nearest integer, with ties to even, so 12.5
        /// gives 12 and 13.5 gives 14, while LatitudeDegrees truncates instead.
        /// </summary>
        public long Latitude_i => Convert.ToInt64(m_Latitude);

        public double Latitude => Convert.ToDouble(m_Latitude);

        public long Longitude_i => Convert.ToInt64(m_Longitude);

        public double Longitude => Convert.ToDouble(m_Longitude);

        /// <summary>
        /// A 2D coordinate has no elevation, so both elevation accessors throw
        /// ASGeometryDimensionException.
        /// </summary>
        public long Elevation_i => throw new ASGeometryDimensionException();

        public double Elevation => throw new ASGeometryDimensionException();

        public Type TypeSafeLongitude
        {
            get { return m_Longitude; }
            // Goes through Lon and not straight to the field, so the radian cache stays current.
            set { Lon = value; }
        }

        public Type TypeSafeLatitude
        {
            get { return m_Latitude; }
            set { Lat = value; }
        }

        /// <summary>
        /// A 3D other without b2DDistance takes the Euclidean length of the vector difference, with
        /// this point at Z 0, in the raw units of the vectors. Every other spherical case goes to
        /// AS2DDistanceCalculator, and a non-spherical other throws.
        /// </summary>
        public double CalcDistanceTo(ICoordinate other, bool b2DDistance = false)
        {
            if (!other.IsSpherical)
            {
                throw new ASGeometryException(new NotImplementedException());
            }

            if (!b2DDistance && other.Is3DCoordinate)
            {
                return (this.Vector3D - other.Vector3D).Length;
            }

            return AS2DDistanceCalculator.CalculateDistance(Vector2D, other.Vector2D);
        }

        /// <summary>
        /// Is3DCoordinate is always false here, so any 3D other throws; the course from
        /// AS2DCourseCalculator is taken as degrees.
        /// </summary>
        public IAngle CalcAngleTo(ICoordinate other)
        {
            if (other == null || !other.IsSpherical)
            {
                throw new ASGeometryException(new NotImplementedException());
            }

            if (!Is3DCoordinate.Equals(other.Is3DCoordinate))
            {
                //Can not comparer angle between 3D and 2D point
                throw new ASGeometryException(new NotImplementedException());
            }

            return new ASAngle(AS2DCourseCalculator.CalculateCourse(Vector2D, other.Vector2D), AngleSystemType.Degree);
        }

        /// <summary>
        /// Returns the course to refPt2 minus the course to refPt1 in radians with no wrapping:
        /// courses of 350 and 10 degrees give 10 - 350 = -340 degrees' worth of radians. Both
        /// points go through the checks of CalcAngleTo and throw in the same cases.
        /// </summary>
        public IAngle CalcAngleTo(ICoordinate refPt1, ICoordinate refPt2)
        {
            IAngle me2Pt1 = CalcAngleTo(refPt1);
            IAngle me2Pt2 = CalcAngleTo(refPt2);

            if (me2Pt1 != null && me2Pt2 != null)
            {
                return new ASAngle(me2Pt2.GetAngleValue(AngleSystemType.Radian) - me2Pt1.GetAngleValue(AngleSystemType.Radian), AngleSystemType.Radian);
            }

            return null;
        }


        /// <summary>
        /// Takes the minimum latitude and the minimum longitude on their own: (10, 20) with (5, 30)
        /// gives (5, 20). Unlike GetUpperLeft and GetLowerRight, there is no test for the
        /// 180-degree meridian.
        /// </summary>
        public ICoordinate GetLowerLeft(ICoordinate other)
        {
            if (!other.IsSpherical)
            {
                throw new ASGeometryException();
            }
            double localdLat = Math.Min(Convert.ToDouble(m_Latitude), other.Vector2D.X);
            double localdLon = Math.Min(Convert.ToDouble(m_Longitude), other.Vector2D.Y);
            return new ASSphereCoord2D<double>(localdLat, localdLon);
        }

        public ICoordinate GetUpperRight(ICoordinate other)
        {
            if (!other.IsSpherical)
            {
                throw new ASGeometryException();
            }
            double otherdLat = Math.Max(Convert.ToDouble(m_Latitude), other.Vector2D.X);
            double otherdLon = Math.Max(Convert.ToDouble(m_Longitude), other.Vector2D.Y);
            return new ASSphereCoord2D<double>(otherdLat, otherdLon);
        }

        /// <summary>
        /// Uses the larger latitude and the smaller longitude. When the longitudes are more than
        /// 180 apart, the pair is taken to span the 180-degree meridian and the larger one becomes
        /// the western edge: 170 and -170 give a difference of 340, so the result keeps 170.
        /// </summary>
        public ICoordinate GetUpperLeft(ICoordinate other)
        {
            if (!other.IsSpherical)
            {
                throw new ASGeometryException();
            }
            double localdLon = Math.Min(Convert.ToDouble(m_Longitude), other.Vector2D.Y);
            double otherdLat = Math.Max(Convert.ToDouble(m_Latitude), other.Vector2D.X);
            double otherdLon = Math.Max(Convert.ToDouble(m_Longitude), other.Vector2D.Y);
            if (Math.Abs(otherdLon - localdLon) > 180)
            {
                localdLon = otherdLon;
            }
            return new ASSphereCoord2D<double>(otherdLat, localdLon);
        }

        /// <summary>
        /// Mirrors GetUpperLeft. It uses the smaller latitude and the larger longitude, and falls
        /// back to the smaller longitude when they are more than 180 apart: 170 and -170 give -170.
        /// </summary>
        public ICoordinate GetLowerRight(ICoordinate other)
        {
            if (!other.IsSpherical)
            {
                throw new ASGeometryException();
            }
            double localdLat = Math.Min(Convert.ToDouble(m_Latitude), other.Vector2D.X);
            double localdLon = Math.Min(Convert.ToDouble(m_Longitude), other.Vector2D.Y);
            double otherdLon = Math.Max(Convert.ToDouble(m_Longitude), other.Vector2D.Y);
            if (Math.Abs(otherdLon - localdLon) > 180)
            {
                otherdLon = localdLon;
            }
            return new ASSphereCoord2D<double>(localdLat, otherdLon);
        }

        /// <summary>
        /// Calculate a point in offset dirrution from this coordinate
        /// Note! this is not beeing true GC coordinate, and angle, but a "translation" of geometry.
        /// </summary>
        /// <param name="v">Offset vector in deciamal degrees</param>
        /// <returns>Translated coordinate</returns>
        public ICoordinate CalculateOffsetCoordinate(ASVector2 v)
        {
            // The sums are not wrapped, so a latitude of 80 offset by 20 yields 100.
            return new ASSphereCoord2D<double>(this.Latitude + v.X, this.Longitude + v.Y);
        }

        public ICoordinate CalculateOffsetCoordinate(ASVector3 v)
        {
            // The sum is wrapped through the % operator. For example, a longitude of 190 becomes
            // (370 % 360) - 180 = -170. C# % keeps the dividend's sign, so the modulus is added
            // and taken again to wrap sums below the lower bound as well.
            double lat = ((((this.Latitude + v.X) + 90) % 180) + 180) % 180 - 90;
            // The latitude line above uses the same scheme with a 180 span and ignores v.Z: 80 +
            // 20 gives ((190 % 180) + 180) % 180 - 90 = -80.
            double lon = ((((this.Longitude + v.Y) + 180) % 360) + 360) % 360 - 180;

            // Latitude ends up in [-90, 90) and longitude in [-180, 180).
            return new ASSphereCoord2D<double>(lat, lon);
        }

        /// <summary>
        /// Moves along a great circle on a sphere of s_EarthRadiusInNM. The distance becomes an
        /// angle by dividing by the radius, the new latitude comes from the spherical sine rule,
        /// and the longitude change comes from Atan2. The bearing is read in radians. The longitude
        /// change is added to this.Longitude without wrapping. For example, 60 NM due north from
        /// latitude 0 gives an angle of about 0.01744 rad, so the latitude is about 0.999 degrees
        /// and the longitude change is 0.
        /// </summary>
        public ICoordinate CalculateOffsetCoordinate(double deltaDistInNM, ASAngle initialBearing)
        {
            double angDistance = deltaDistInNM / s_EarthRadiusInNM;
            double dftDecLat = ASAngle.ConvertDegree2Radian(this.Latitude);

            double sinDftDecLat = Math.Sin(dftDecLat);
            double cosDftDecLat = Math.Cos(dftDecLat);

            double sindAngDistance = Math.Sin(angDistance);
            double cosdAngDistance = Math.Cos(angDistance);

            var decLat = Math.Asin(sinDftDecLat * cosdAngDistance + cosDftDecLat * sindAngDistance * Math.Cos(initialBearing.Radian));
            var decLon = Math.Atan2(Math.Sin(initialBearing.Radian) * sindAngDistance * cosDftDecLat, cosdAngDistance - sinDftDecLat * Math.Sin(decLat));


            return new ASSphereCoord2D<double>(ASAngle.ConvertRadian2Degree(decLat), this.Longitude + ASAngle.ConvertRadian2Degree(decLon));
        }

        /// <summary>
        /// Returns null for a null other or a fraction outside [0, 1]. Fractions within 0.01 of
        /// either end snap to that endpoint and skip the trigonometry.
        /// </summary>
        public ASSphereCoord2D<double> CalculateGCIntermediatePoint(ASSphereCoord2D<Type> other, double fraction)
        {
            if (other == null || fraction < 0d || fraction > 1)
            {
                return null;
            }

            if (Math.Abs(fraction) <= 0.01)
            {
                return new ASSphereCoord2D<double>(Vector2D.X, Vector2D.Y);
            }

            if (Math.Abs(fraction - 1) <= 0.01)
            {
                return new ASSphereCoord2D<double>(other.Vector2D.X, other.Vector2D.Y);
            }

            double f1 = this.Latitude * s_pihalfdegree;
            double l1 = this.Longitude * s_pihalfdegree;
            double f2 = other.Latitude * s_pihalfdegree;
            double l2 = other.Longitude * s_pihalfdegree;

            double dor180 = 0.0;

            // When the signs differ and the absolute longitudes add up to more than 180, the short
            // way between the points crosses the 180-degree meridian, so one longitude is shifted
            // by 360. For 170 and -170: |180 - 170| = 10 is not more than 350, so dor180 = -180
            // and l1 becomes -360 + 170 = -190 degrees, which makes l1 - l2 = -20.
            if (Math.Sign(this.Longitude) != Math.Sign(other.Longitude) && Math.Abs(this.Longitude) + Math.Abs(other.Longitude) > 180)
            {
                if (Math.Abs(180d - this.Longitude) > Math.Abs(180d - other.Longitude))
                {
                    dor180 = Math.Sign(this.Longitude) * 180;
                    l2 = (2 * dor180 + other.Longitude) * s_pihalfdegree;
                }
                else
                {
                    dor180 = Math.Sign(other.Longitude) * 180;
                    l1 = (2 * dor180 + this.Longitude) * s_pihalfdegree;
                }
            }

            // Cosine of the central angle from the spherical law of cosines; Math.Min keeps
            // rounding above 1 from making Acos return NaN.
            double iSinF1SinF2CosF1CosF2CosGab = Math.Sin(f1) * Math.Sin(f2) + Math.Cos(f1) * Math.Cos(f2) * Math.Cos(l1 - l2);
            double iExtM = Math.Acos(Math.Min(1d, iSinF1SinF2CosF1CosF2CosGab));
            // A zero angle means the points coincide. Returning here avoids dividing by Sin(0) in
            // the weights below.
            if (iExtM == 0d)
            {
                return new ASSphereCoord2D<double>(Vector2D.X, Vector2D.Y);
            }
            // Interpolation weights along the arc: each endpoint is turned into a unit vector, the
            // two vectors are weighted and summed, and Atan2 turns the sum back into latitude and
            // longitude.
            double iExtA = Math.Sin((1 - fraction) * iExtM) / Math.Sin(iExtM);
            double iExtB = Math.Sin(fraction * iExtM) / Math.Sin(iExtM);

            double iExtX = iExtA * Math.Cos(f1) * Math.Cos(l1) + iExtB * Math.Cos(f2) * Math.Cos(l2);
            double iExtY = iExtA * Math.Cos(f1) * Math.Sin(l1) + iExtB * Math.Cos(f2) * Math.Sin(l2);
            double iExtZ = iExtA * Math.Sin(f1) + iExtB * Math.Sin(f2);

            double iIntermediateLat = Math.Atan2(iExtZ, Math.Sqrt(iExtX * iExtX + iExtY * iExtY));
            double iIntermediateLon = Math.Atan2(iExtY, iExtX);

            if (iIntermediateLon > 180)
            {
                iIntermediateLon = iIntermediateLon - 360;
            }
            else if (iIntermediateLon < -180)
            {
                iIntermediateLon = iIntermediateLon + 360;
            }

            // Both angles come from Atan2 in radians and are turned into degrees only here.
            return new ASSphereCoord2D<double>(iIntermediateLat * 180 / Math.PI, iIntermediateLon * 180 / Math.PI);
        }

        /// <summary>
        /// Scales both components with no wrapping or range check.
        /// </summary>
        public ICoordinate CalculateMultiplication(double multiplicator)
        {
            return new ASSphereCoord2D<double>(Latitude * multiplicator, Longitude * multiplicator);
        }

        /// <summary>
        /// Double division does not throw, so a divisor of 0 yields infinities or NaN.
        /// </summary>
        public ICoordinate CalculateDivision(double divisor)
        {
            return new ASSphereCoord2D<double>(Latitude / divisor, Longitude / divisor);
        }

        /// <summary>
        /// Normalises both points with % and picks each axis through a delegate. When the longitude
        /// signs differ, the negative one becomes ((180 - lon) % 360) - 180, so -170 turns into
        /// 170. A zero longitude has sign 0 and so goes to the mixed-sign branches.
        /// </summary>
        private ICoordinate getCoord(ICoordinate other, NumberSelector xDelegate, NumberSelector yDelegate)
        {
            double localdLat = Convert.ToDouble(m_Latitude);
            double localdLon = Convert.ToDouble(m_Longitude);
            double otherdLat = other.Vector2D.X;
            double otherdLon = other.Vector2D.Y;

            if (Math.Sign(localdLon) == Math.Sign(otherdLon))
            {
                return new ASSphereCoord2D<double>(xDelegate(((localdLat + 90) % 180) - 90, ((otherdLat + 90) % 180) - 90), yDelegate(((localdLon + 180) % 360) - 180, ((otherdLon + 180) % 360) - 180));
            }

            if (Math.Sign(otherdLon) == -1)
            {
                return new ASSphereCoord2D<double>(xDelegate(((localdLat + 90) % 180) - 90, ((otherdLat + 90) % 180) - 90), yDelegate(((localdLon + 180) % 360) - 180, ((180 - (otherdLon)) % 360) - 180));
            }
            else
            {
                return new ASSphereCoord2D<double>(xDelegate(((localdLat + 90) % 180) - 90, ((otherdLat + 90) % 180) - 90), yDelegate(((180 - (localdLon)) % 360) - 180, ((otherdLon + 180) % 360) - 180));
            }
        }

        /// <summary>
        /// The format swaps the arguments so the output reads longitude then latitude. en-US fixes
        /// the decimal point, and the raw Type values are printed without the F3 default.
        /// </summary>
        public string ToWKTString()
        {
            return string.Format(new CultureInfo("en-US"), "{1} {0}", m_Latitude, m_Longitude);
        }

        /// <summary>
        /// Any ASSphereCoord2D&lt;Type&gt;, including the double subclass, compares by value
        /// through Compare; any other object falls back to reference equality.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj != null && obj is ASSphereCoord2D<Type>)
            {
                return Compare(obj as ASSphereCoord2D<Type>) == 0;
            }
            else
            {
                return base.Equals(obj);
            }
        }

        /// <summary>
        /// XOR of the two double hashes, so (a, b) and (b, a) hash the same; equal values give
        /// equal hashes, as Equals requires.
        /// </summary>
        public override int GetHashCode()
        {
            return Convert.ToDouble(Lat).GetHashCode() ^ Convert.ToDouble(Lon).GetHashCode();
        }

        /// <summary>
        /// Orders by latitude, then by longitude; null sorts first. If a value is NaN, every
        /// comparison fails and the result is 1.
        /// </summary>
        public int Compare(ASSphereCoord2D<Type> other)
        {
            if ((object)other == null)
            {
                return 1;
            }

            if (Convert.ToDouble(Lat) == Convert.ToDouble(other.Lat) && Convert.ToDouble(Lon) == Convert.ToDouble(other.Lon))
            {
                return 0;
            }
            else if (Convert.ToDouble(Lat) < Convert.ToDouble(other.Lat))
            {
                return -1;
            }
            else if (Convert.ToDouble(Lat) > Convert.ToDouble(other.Lat))
            {
                return 1;
            }
            else
            {
                if (Convert.ToDouble(Lon) < Convert.ToDouble(other.Lon))
                {
                    return -1;
                }
                else
                {
                    return 1;
                }
            }
        }

        /// <summary>
        /// Two nulls are equal, and one null is never equal to a non-null.
        /// </summary>
        public static bool operator ==(ASSphereCoord2D<Type> leftOperand, ASSphereCoord2D<Type> rightOperand)
        {
            if ((object)leftOperand == null)
            {
                return (object)rightOperand == null;
            }
            if ((object)rightOperand == null)
            {
                return false;
            }

            return leftOperand.Compare(rightOperand) == 0;
        }

        public static bool operator !=(ASSphereCoord2D<Type> leftOperand, ASSphereCoord2D<Type> rightOperand)
        {
            if ((object)leftOperand == null)
            {
                return (object)rightOperand != null;
            }
            if ((object)rightOperand == null)
            {
                return true;
            }

            return leftOperand.Compare(rightOperand) != 0;
        }

        /// <summary>
        /// Null counts as smaller than any non-null coordinate, which matches Compare putting null
        /// first.
        /// </summary>
        public static bool operator <(ASSphereCoord2D<Type> leftOperand, ASSphereCoord2D<Type> rightOperand)
        {
            if ((object)leftOperand == null)
            {
                return (object)rightOperand != null;
            }
            if ((object)rightOperand == null)
            {
                return false;
            }

            return leftOperand.Compare(rightOperand) < 0;
        }

        public static bool operator >(ASSphereCoord2D<Type> leftOperand, ASSphereCoord2D<Type> rightOperand)
        {
            // Note that two nulls make > return false.
            if ((object)leftOperand == null)
            {
                return false;
            }
            if ((object)rightOperand == null)
            {
                return true;
            }
            return leftOperand.Compare(rightOperand) > 0;
        }

        public override string ToString()
        {
            return ToString("", null);
        }

        /// <summary>
        /// Defaults to F3 and the current culture, giving "(12.513;20.000)", or "(12,513;20,000)"
        /// under a comma-decimal culture; the ';' separator keeps such commas unambiguous.
        /// </summary>
        public virtual string ToString(string decimalFormat, IFormatProvider formatProvider = null)
        {
            if (string.IsNullOrEmpty(decimalFormat))
            {
                decimalFormat = "F3";
            }
            if (formatProvider == null)
            {
                formatProvider = CultureInfo.CurrentCulture;
            }
            return ($"({Convert.ToDouble(m_Latitude).ToString(decimalFormat, formatProvider)};{Convert.ToDouble(m_Longitude).ToString(decimalFormat, formatProvider)})");
        }

        /// <summary>
        /// Both grad formats print absolute values followed by the hemisphere letter. For 12.5125
        /// the degree-minute-second form shows 12°30'45.000"N, and the degree-decimal-minute form
        /// adds seconds / 60 to the minutes, giving 12°30.750'N. A format value not listed here
        /// returns an empty string.
        /// </summary>
        public string ToGradString(GradientFormat format, string decimalFormat = "", IFormatProvider formatProvider = null)
        {
            if (string.IsNullOrEmpty(decimalFormat))
            {
                decimalFormat = "F3";
            }

            if (formatProvider == null)
            {
                formatProvider = CultureInfo.CurrentCulture;
            }

            string retVal = "";
            switch (format)
            {
                case GradientFormat.DecimalDegrees:
                    retVal = ToString(decimalFormat, formatProvider);
                    break;
                case GradientFormat.GradMinSecDegrees:
                    retVal = string.Format("{0}°{1}'{2}\"{3} {4}°{5}'{6}\"{7}", Math.Abs(LatitudeDegrees), Math.Abs(LatitudeMinutes), Math.Abs(LatitudeSeconds).ToString(decimalFormat, formatProvider), LatitudeSymbol,
                        Math.Abs(LongitudeDegrees), Math.Abs(LongitudeMinutes), Math.Abs(LongitudeSeconds).ToString(decimalFormat, formatProvider), LongitudeSymbol);
                    break;
                case GradientFormat.GradDecimalDegrees:
                    retVal = string.Format("{0}°{1}'{2} {3}°{4}'{5}", Math.Abs(LatitudeDegrees), Math.Abs(LatitudeMinutes + LatitudeSeconds / 60).ToString(decimalFormat, formatProvider), LatitudeSymbol,
                        Math.Abs(LongitudeDegrees), Math.Abs(LongitudeMinutes + LongitudeSeconds / 60).ToString(decimalFormat, formatProvider), LongitudeSymbol);
                    break;
                case GradientFormat.UTMDegrees:
                    throw new NotSupportedException();
            }
            return retVal;
        }
        /// <summary>
        /// These five methods hand this instance to CoordinateFormatHelper, which does all of the
        /// formatting.
        /// </summary>
        public string ToIcaoString()
        {
            return CoordinateFormatHelper.GetIcaoCoordinateAsString(this);
        }

        public string ToDMSString(bool omitSeconds = false)
        {
            var retVal = CoordinateFormatHelper.GetCoordinateAsDMSString(this, omitSeconds);
            return retVal;
        }

        public string ToFormatedString(ECoordinateFormat format)
        {
            var retVal = CoordinateFormatHelper.ToFormatedString(this, format);
            return retVal;
        }

        public string LatitudeToFormatedString(ECoordinateFormat format)
        {
            var retVal = CoordinateFormatHelper.LatitudeToFormatedString(this, format);
            return retVal;
        }

        public string LongitudeToFormatedString(ECoordinateFormat format)
        {
            var retVal = CoordinateFormatHelper.LongitudeToFormatedString(this, format);
            return retVal;
        }

        /// <summary>
        /// This is a flat-earth approximation that scales the longitude difference by the cosine of
        /// the mean latitude. It is accurate only for short distances, and the result is in
        /// nautical miles. It reads the cached radians, which the setters keep current.
        /// </summary>
        public double CalcEquirectangularDistance(ISphericalCoordinate coord)
        {
            // The longitude difference is used as it stands, so points at 179 and -179 are treated
            // as 358 degrees apart.
            var x = (coord.LongitudeInRadians - m_CachedLonRadian) * Math.Cos((coord.LatitudeInRadians + m_CachedLatRadian) / 2);
            var y = coord.LatitudeInRadians - m_CachedLatRadian;
            var d = Math.Sqrt((x * x) + (y * y)) * s_EarthRadiusInNM;
            return d;
        }

        /// <summary>
        /// Both values come from the caches, so after the parameterless constructor they read 0.
        /// </summary>
        public double LatitudeInRadians => m_CachedLatRadian;

        public double LongitudeInRadians => m_CachedLonRadian;

        /// <summary>
        /// Double.Epsilon is the smallest positive double, so the test passes only when the values
        /// are equal; a null on either side, or on both, gives false.
        /// </summary>
        public bool Equals(ISphericalCoordinate x, ISphericalCoordinate y)
        {
            if (x==null||y==null)
            {
                return false;
            }
            return Math.Abs(x.Latitude - y.Latitude) < Double.Epsilon && Math.Abs(x.Longitude - y.Longitude) < Double.Epsilon;
        }

        public int GetHashCode(ISphericalCoordinate obj)
        {
            // Rounds each value to four decimals and sums the scaled results: (12.34567, 1.0)
            // gives 123457 + 10000 = 133457. Coordinates that Equals accepts therefore always hash
            // alike, and a swap such as (1, 2) and (2, 1) collides.
            return (int)Math.Round(obj.Latitude * 10000, 0) + (int)Math.Round(obj.Longitude * 10000, 0);
        }
    }

    [Serializable]
    public class ASSphereCoord2D : ASSphereCoord2D<double>
    {
        private static ASSphereCoord2D s_NorthPole = new ASSphereCoord2D(90, 0);
        private static ASSphereCoord2D s_SouthPole = new ASSphereCoord2D(-90, 0);
        private static ASSphereCoord2D s_Origo = new ASSphereCoord2D(0, 0);

        public static ASSphereCoord2D Origo => s_Origo;
        public static ASSphereCoord2D NorthPole => s_NorthPole;
        public static ASSphereCoord2D SouthPole => s_SouthPole;

        public ASSphereCoord2D() : base()
        {
        }

        public ASSphereCoord2D(double latitude, double longitude) : base(latitude, longitude)
        {
        }

        /// <summary>
        /// The base constructor already stores Vector2D.X as latitude and Y as longitude, so the
        /// IsSpherical check runs after that. A non-spherical input still ends in
        /// ArgumentException.
        /// </summary>
        public ASSphereCoord2D(ICoordinate coordinate) : base(coordinate.Vector2D.X, coordinate.Vector2D.Y)
        {
            if (!coordinate.IsSpherical)
            {
                throw new ArgumentException("Illegal coordinate provided for sphere coordinate constructor");
            }

            this.Lat = coordinate.Vector2D.X;
            this.Lon = coordinate.Vector2D.Y;
        }

        public double LongitudeAsDouble
        {
            // Type is double here, so the field is returned directly; the setter goes through Lon
            // so the radian cache stays current.
            get { return m_Longitude; }
            set { Lon = value; }
        }

        public double LatitudeAsDouble
        {
            get { return m_Latitude; }
            set { Lat = value; }
        }

        public override bool Equals(object obj)
        {
            return base.Equals(obj);
        }

        /// <summary>
        /// Gives the subclass a Compare overload of its own; the ordering comes unchanged from the
        /// generic Compare.
        /// </summary>
        public int Compare(ASSphereCoord2D other)
        {
            if ((object)other == null)
            {
                return 1;
            }

            return base.Compare(other);
        }

        public static bool operator ==(ASSphereCoord2D leftOperand, ASSphereCoord2D rightOperand)
        {
            // The casts make the call bind to the generic operators. Without them this operator
            // would call itself and recurse without end; the same holds for the three below.
            return (ASSphereCoord2D<double>)leftOperand == (ASSphereCoord2D<double>)rightOperand;
        }

        public static bool operator !=(ASSphereCoord2D leftOperand, ASSphereCoord2D rightOperand)
        {
            return (ASSphereCoord2D<double>)leftOperand != (ASSphereCoord2D<double>)rightOperand;
        }

        public static bool operator <(ASSphereCoord2D leftOperand, ASSphereCoord2D rightOperand)
        {
            return (ASSphereCoord2D<double>)leftOperand < (ASSphereCoord2D<double>)rightOperand;
        }

        public static bool operator >(ASSphereCoord2D leftOperand, ASSphereCoord2D rightOperand)
        {
            return (ASSphereCoord2D<double>)leftOperand > (ASSphereCoord2D<double>)rightOperand;
        }
    }
}
