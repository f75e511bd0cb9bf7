using System;
using System.Collections.Generic;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASGeometry.Distance;
using System.Globalization;
using SelnoTix.Utility.ASGeometry.Angle;
using System.Linq;
using SelnoTix.Utility.ASGeometry.Formating;

namespace SelnoTix.Utility.ASGeometry.Coordinates
{
	[Serializable]
	public class ASSphereCoord3D<LatLongType, ElevationType> : ICoordinate, ISphericalCoordinate, IEqualityComparer<ISphericalCoordinate> 
        where LatLongType : struct
    {
		#region Fields

		protected LatLongType m_Latitude = new LatLongType();
		protected LatLongType m_Longitude = new LatLongType();
		protected ElevationType m_Elevation = default(ElevationType);

        /// <summary>
        /// These cached radian fields are not read; the radian properties convert the current
        /// degree values.
        /// </summary>
        private double m_CachedLonRadian;
        private double m_CachedLatRadian;

		/// <summary>
		/// Shared default instance for this generic pairing; all ASSphereCoord3D objects of the
		/// same type arguments return this same object.
		/// </summary>
		private static ASSphereCoord3D<LatLongType, ElevationType> s_Origo = new ASSphereCoord3D<LatLongType, ElevationType>();

		#endregion

		#region Constructors
		public ASSphereCoord3D(LatLongType lat = default(LatLongType), LatLongType lon = default(LatLongType), ElevationType elevation = default(ElevationType))
		{
			m_Latitude = lat;
			m_Longitude = lon;
			m_Elevation = elevation;
		}

		public ASSphereCoord3D()
		{
			this.m_Latitude = new LatLongType();
			this.m_Longitude = new LatLongType();
			this.m_Elevation = default(ElevationType);
		}
		#endregion

		#region ICoordinateSystem-interface

		public bool Is3DCoordinate { get { return true; } }
		public bool IsCartesian { get { return false; } }
		public bool IsSpherical { get { return true; } }

		public ASSphereCoord3D<LatLongType, ElevationType> Origo
		{
			get { return s_Origo; }
		}
        
		public ICoordinate OrigoCoordinate
		{
			get { return s_Origo; }
		}
		#endregion

		#region Gradient string properties/methods

		public char LatitudeSymbol
		{
			get { return (Math.Sign(this.Latitude) == 1 ? 'N' : 'S'); }
		}

		public Int32 LatitudeDegrees
		{
			get { return (Int32)this.Latitude; }
		}

		public Int32 LatitudeMinutes
		{
			// Truncating casts keep the sign of the latitude, so for -12.5 the degrees are -12 and
			// the minutes -30; formatting uses Math.Abs together with the hemisphere symbol.
			get { return (Int32)((this.Latitude - LatitudeDegrees) * 60); }
		}

		public Double LatitudeSeconds
		{
			// Example: 12.5125 gives 12 degrees, 30 minutes and 45 seconds, since 0.0125 * 3600 =
			// 45.
			get { return (this.Latitude - LatitudeDegrees - (LatitudeMinutes / 60d)) * 3600; }
		}

		public char LongitudeSymbol
		{
			get { return (Math.Sign(this.Longitude) == 1 ? 'E' : 'W'); }
		}

		public Int32 LongitudeDegrees
		{
			get { return (Int32)this.Longitude; }
		}

		public Int32 LongitudeMinutes
		{
			get { return (Int32)((this.Longitude - LongitudeDegrees) * 60); }
		}

		public Double LongitudeSeconds
		{
			get { return (this.Longitude - LongitudeDegrees - (LongitudeMinutes / 60d)) * 3600; }
		}
        #endregion

        #region IConvertable

        public ICoordinate As2DCoordinate
        {
            get { return new ASSphereCoord2D<LatLongType>(m_Latitude, m_Longitude); }
        }
        #endregion

        #region Coordinate Properties
		// Latitude and Longitude as decimal values (-90 - +90 and -180 - +180 ) ; Should be only cordinate, where elevation makes sense.
		public LatLongType Lat
		{
			get { return this.m_Latitude; }
			set { this.m_Latitude = value; }
		}
		public LatLongType Lon
		{
			get { return this.m_Longitude; }
			set { this.m_Longitude = value; }
		}
		public ElevationType Elev
		{
			get { return this.m_Elevation; }
			set { this.m_Elevation = value; }
		}


        //type based get accessors - convert local type into needed type
		public long Latitude_i
		{
			get { return Convert.ToInt64(m_Latitude); }
		}
		public double Latitude
		{
			get {return Convert.ToDouble(m_Latitude); }
		}
		public long Longitude_i
		{
			get { return Convert.ToInt64(m_Longitude); }
		}
		public double Longitude
		{
			get {return Convert.ToDouble(m_Longitude); }
		}
		public long Elevation_i
		{
			get { return Convert.ToInt64(m_Elevation); }
		}
		public double Elevation
		{
			get {return Convert.ToDouble(m_Elevation); }
		}
		#endregion

		#region Functions

		public override string ToString()
		{
			return ToString("", null);
		}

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

			return "(" + Convert.ToDouble(m_Latitude).ToString(decimalFormat, formatProvider) + ";" +
				Convert.ToDouble(m_Longitude).ToString(decimalFormat, formatProvider) + ";" +
				Convert.ToDouble(m_Elevation).ToString(decimalFormat, formatProvider) + ")";
		}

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

			string result = "";
			switch (format)
			{
				case GradientFormat.DecimalDegrees:
					result = ToString(decimalFormat, formatProvider);
					break;
				case GradientFormat.GradMinSecDegrees:
					// Produces text such as 12°30'45.000"N 8°15'0.000"E 100.000.
					result = String.Format("{0}°{1}'{2}\"{3} {4}°{5}'{6}\"{7} {8}",
						Math.Abs(LatitudeDegrees), Math.Abs(LatitudeMinutes), Math.Abs(LatitudeSeconds).ToString(decimalFormat, formatProvider), LatitudeSymbol,
						Math.Abs(LongitudeDegrees), Math.Abs(LongitudeMinutes), Math.Abs(LongitudeSeconds).ToString(decimalFormat, formatProvider), LongitudeSymbol,
						Elevation.ToString(decimalFormat, formatProvider));
					break;
				case GradientFormat.GradDecimalDegrees:
					// Seconds are folded back into decimal minutes, for example 30' 45" gives
					// 30.750'.
					result = String.Format("{0}°{1}'{2} {3}°{4}'{5}",
						Math.Abs(LatitudeDegrees), Math.Abs((LatitudeMinutes + (LatitudeSeconds/60))).ToString(decimalFormat, formatProvider), LatitudeSymbol,
						Math.Abs(LongitudeDegrees), Math.Abs((LongitudeMinutes + (LongitudeSeconds/60))).ToString(decimalFormat, formatProvider), LongitudeSymbol);
					break;
				case GradientFormat.UTMDegrees:
					throw new NotSupportedException();
				default:
					break;
			}
			return result;
		}

		#endregion

		#region Vectors

		/// <summary>
		/// Returns this coordinate as <see cref="ASVector3"/>
		/// </summary>
		public ASVector3 Vector3D
		{
			get
			{
				return new ASVector3(Latitude, Longitude, Elevation);
			}
		}

		/// <summary>
		/// Returns this coordinate as <see cref="ASVector2"/>
		/// </summary>
		public ASVector2 Vector2D
		{
			get
			{
				return new ASVector2(Latitude, Longitude);
			}
		}
		#endregion

		#region Calculations


		public virtual double CalcDistanceTo(ICoordinate other, bool b2DDistance = true)
		{
			if (!other.IsSpherical)
			{
				throw new ASGeometryException(new NotImplementedException(), "", SeverityLevel.Error);
			}

			// Both branches return the 2D distance, so elevation never takes part, whatever the
			// flag says.
			if (!b2DDistance && other.Is3DCoordinate)
			{
				return AS2DDistanceCalculator.CalculateDistance(this.Vector2D, other.Vector2D);
			}
			else
			{
				return AS2DDistanceCalculator.CalculateDistance(this.Vector2D, other.Vector2D);
			}
		}


		public IAngle CalcAngleTo(ICoordinate other)
		{
			if (!other.IsSpherical)
			{
				throw new ASGeometryException(new NotImplementedException(), "", SeverityLevel.Error);
			}

			if (this.Is3DCoordinate != other.Is3DCoordinate)
			{
				throw new ASGeometryException(new NotImplementedException(), "", SeverityLevel.Error);
			}
			ASVector2 temp1 = this.Vector2D;
			ASVector2 temp2 = other.Vector2D;
			// Shifting by +90/+180 maps latitude to 0..180 and longitude to 0..360 before the
			// course is worked out.
			temp1.X = temp1.X + 90;
			temp1.Y = temp1.Y + 180;
			temp2.X = temp2.X + 90;
			temp2.Y = temp2.Y + 180;

			return new ASAngle(AS2DCourseCalculator.CalculateCourse(temp1, temp2), AngleSystemType.Degree);
		}


		public IAngle CalcAngleTo(ICoordinate refPt1, ICoordinate refPt2)
		{
			if (refPt1 == null || refPt2 == null)
			{

				return null;
			}

			if (this.IsSpherical != refPt1.IsSpherical || this.IsSpherical != refPt2.IsSpherical)
			{
				return null;
			}

			// This angle is taken between plain vectors of shifted degree values (with elevation
			// as Z), not between great-circle directions, and is returned in radians.
			ASVector3 temp1 = (refPt1.Vector3D + new ASVector3(90, 180, 0));
			ASVector3 temp2 = (refPt2.Vector3D + new ASVector3(90, 180, 0));
			ASVector3 cn = this.Vector3D + new ASVector3(90, 180, 0);

			temp1 = temp1 - cn;
			temp2 = temp2 - cn;

			double temp1RelativeLength = temp1.Length;
			double temp2RelativeLength = temp2.Length;

			// A reference point equal to this one gives a zero-length vector, which would make the
			// division below undefined.
			if (temp1RelativeLength < double.Epsilon || temp2RelativeLength < double.Epsilon)
			{
				throw new ArithmeticException();
			}

			double c = temp1.CalculateDotProduct(temp2)/(temp1RelativeLength*temp2RelativeLength);
			double w = Math.Acos(c);

			return new ASAngle(w, AngleSystemType.Radian);
		}


		public ASSphereCoord3D<double, int> CalculateGCIntermediatePoint(ASSphereCoord3D<LatLongType, ElevationType> other, double fraction)
		{

			// Some basic parameter checks
			if (other == null || fraction < 0 || fraction > 1)
			{

				return null;
			}

			ASSphereCoord3D<double, int> result;

			// check how close to 0 or 1 the given fraction is, and return
			// the closest point
			if (Math.Abs(fraction) <= 0.01)
			{
				result = new ASSphereCoord3D<double, int>(this.Vector3D.X, this.Vector3D.Y, (int)this.Vector3D.Z);

				return result;
			}
			else if (Math.Abs(fraction - 1) <= 0.01)
			{
				result = new ASSphereCoord3D<double, int>(other.Vector3D.X, other.Vector3D.Y, (int)other.Vector3D.Z);

				return result;
			}

			// create the 2d node for calculating the latitude/longitude of the GC Intermediate point
			var from2d = new ASSphereCoord2D<double>(this.Vector2D.X, this.Vector2D.Y);
			var to2d = new ASSphereCoord2D<double>(other.Vector2D.X, other.Vector2D.Y);

			ASSphereCoord2D<double> intermediateGCPoint = from2d.CalculateGCIntermediatePoint(to2d, fraction);

			// something went wrong?
			if (intermediateGCPoint == null)
			{
				return null;
			}

			// finally compute the height and create the final intermediate node
			// the should be done 'somewhere' anyway just to make sense of displaying
			// the correct elevations.
			var height = (int)Vector3D.Z + (int)(fraction * (other.Vector3D.Z - Vector3D.Z));

			result = new ASSphereCoord3D<double, int>(intermediateGCPoint.Vector2D.X, intermediateGCPoint.Vector2D.Y,
				height);

			return result;
		}

        /// <summary>
        /// Calculates lower left point between this and other node.
        /// </summary>
        /// <param name="other">Other node.</param>
        /// <returns>Lower left node.</returns>
        public ICoordinate GetLowerLeft(ICoordinate other)
        {
            if (!other.IsSpherical)
            {
                throw new ASGeometryException();
            }

            return getCoord(other, new NumberSelector(Math.Min), new NumberSelector(Math.Min), new NumberSelector(Math.Min));
        }

		/// <summary>
		/// Calculates upper right point between this and other node.
		/// </summary>
		/// <param name="other">Other node.</param>
		/// <returns>Upper right node.</returns>
		public ICoordinate GetUpperRight(ICoordinate other)
		{
			if (!other.IsSpherical)
			{
				throw new ASGeometryException();
			}

			return getCoord(other, new NumberSelector(Math.Max), new NumberSelector(Math.Max), new NumberSelector(Math.Max));
		}

		/// <summary>
		/// Calculates upper left point between this and other node.
		/// </summary>
		/// <param name="other">Other node.</param>
		/// <returns>Upper left node.</returns>
		public ICoordinate GetUpperLeft(ICoordinate other)
		{
			if (!other.IsSpherical)
			{
				throw new ASGeometryException();
			}

			return getCoord(other, new NumberSelector(Math.Max), new NumberSelector(Math.Min), new NumberSelector(Math.Min));
		}

		/// <summary>
		/// Calculates lower right point between this and other node.
		/// </summary>
		/// <param name="other">Other node.</param>
		/// <returns>Lower right node.</returns>
		public ICoordinate GetLowerRight(ICoordinate other)
		{
			if (!other.IsSpherical)
			{
				throw new ASGeometryException();
			}

			return getCoord(other, new NumberSelector(Math.Min), new NumberSelector(Math.Max), new NumberSelector(Math.Max));
		}

		/// <summary>
		/// Calculates coordinate with vector offset.
		/// </summary>
		/// <param name="v">Vector.</param>
		/// <returns>Coordinate.</returns>
		public ICoordinate CalculateOffsetCoordinate(ASVector2 v)
		{
			// The modulo wraps the offset result back into range; C# % keeps the sign of its
			// dividend, so the modulus is added and taken again to wrap negative sums as well.
			return new ASSphereCoord3D<double, double>(
					((((Latitude + v.X + 90) % 180) + 180) % 180) - 90,
					((((Longitude + v.Y + 180) % 360) + 360) % 360) - 180,
					Elevation
			);
		}

		/// <summary>
		/// Calculates coordinate with vector offset.
		/// </summary>
		/// <param name="v">Vector.</param>
		/// <returns>Coordinate.</returns>
		public ICoordinate CalculateOffsetCoordinate(ASVector3 v)
		{
			return new ASSphereCoord3D<double, double>(
					((((Latitude + v.X + 90) % 180) + 180) % 180) - 90,
					((((Longitude + v.Y + 180) % 360) + 360) % 360) - 180,
					Elevation + v.Z
			);
		}

		/// <summary>
		/// Calculates coordinate the result of multiplication coordinate by float value.
		/// </summary>
		/// <param name="multiplicator">Multiplication value.</param>
		/// <returns>Result coordinate.</returns>
		public ICoordinate CalculateMultiplication(double multiplicator)
		{
			return new ASSphereCoord3D<double, double>(Latitude * multiplicator, Longitude * multiplicator, Elevation * multiplicator);
		}

		/// <summary>
		/// Divison coordinate by float value.
		/// </summary>
		/// <param name="divisor">Divisor.</param>
		/// <returns>Result coordinate.</returns>
		public ICoordinate CalculateDivision(double divisor)
		{
			return new ASSphereCoord3D<double, double>(Latitude / divisor, Longitude / divisor, Elevation / divisor);
		}

		private delegate double NumberSelector(double x1, double x2);


		private ICoordinate getCoord(ICoordinate other, NumberSelector xDelegate, NumberSelector yDelegate, NumberSelector zDelegate)
		{
			if (other.Is3DCoordinate)
			{
				// Values are shifted into non-negative ranges, picked with Min/Max and then
				// shifted back, which keeps the ordering of the raw values unchanged.
				return new ASSphereCoord3D<double, double>(xDelegate(Convert.ToDouble(this.m_Latitude) + 90, other.Vector3D.X + 90) - 90,
						yDelegate(Convert.ToDouble(this.m_Longitude) + 180, other.Vector3D.Y + 180) - 180,
						zDelegate(Convert.ToDouble(this.m_Elevation), other.Vector3D.Z));
			}
			// A 2D other yields a 2D result, so this coordinate's elevation is dropped.
			return new ASSphereCoord2D<double>(xDelegate(Convert.ToDouble(this.m_Latitude) + 90, other.Vector2D.X + 90) - 90,
					yDelegate(Convert.ToDouble(this.m_Longitude) + 180, other.Vector2D.Y + 180) - 180);

		}
		#endregion

		#region Conversions
		#region WKT String conversion
		/// <summary>
		/// Returns the ASSphereCoord3D in WKT formatted string
		/// </summary>
		/// <returns></returns>
		public string ToWKTString()
		{
			// WKT order is longitude, latitude, elevation; en-US keeps '.' as the decimal
			// separator whatever the current culture.
			return String.Format(new CultureInfo("en-US"), "{1} {0} {2}", this.m_Latitude, this.m_Longitude, this.m_Elevation);
		}
		#endregion
		#endregion

        #region Objects Operations

        public override bool Equals(object obj)
        {
            // Equality goes through Compare, so coordinates with equal lat, lon and elevation are
            // equal. GetHashCode hashes the same values, so hash-based collections agree.
            if (obj != null && obj is ASSphereCoord3D<LatLongType, ElevationType>) return Compare(obj as ASSphereCoord3D<LatLongType, ElevationType>) == 0;
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return Convert.ToDouble(m_Latitude).GetHashCode() ^ Convert.ToDouble(m_Longitude).GetHashCode() ^ Convert.ToDouble(m_Elevation).GetHashCode();
        }

		/// <summary>
		/// Compares two positions first by latitude, then by longitude
		/// </summary>
		/// <param name="other"></param>
		/// <returns></returns>
		public int Compare(ASSphereCoord3D<LatLongType, ElevationType> other)
		{
			if ((object)other == null)
			{
				return 1;
			}

			// Elevation only breaks ties between positions that share a location; a null int?
			// elevation compares as 0.
			if ((Convert.ToDouble(Lat) == Convert.ToDouble(other.Lat)) && (Convert.ToDouble(Lon) == Convert.ToDouble(other.Lon)))
			{
				return Convert.ToDouble(Elev).CompareTo(Convert.ToDouble(other.Elev));
			}

			if (Convert.ToDouble(Lat) < Convert.ToDouble(other.Lat))
			{
				return -1;
			}
			if (Convert.ToDouble(Lat) > Convert.ToDouble(other.Lat))
			{
				return 1;
			}
			if (Convert.ToDouble(Lon) < Convert.ToDouble(other.Lon))
			{
				return -1;
			}
			// Reached only when latitudes are equal and longitude is greater, because the
			// full-equality case has already returned.
			return 1;
		}
		public static bool operator ==(ASSphereCoord3D<LatLongType, ElevationType> leftOperand, ASSphereCoord3D<LatLongType, ElevationType> rightOperand)
		{
			if ((object)leftOperand != null)
			{
				return (object)rightOperand != null && leftOperand.Compare(rightOperand) == 0;
			}
			if ((object)rightOperand != null)
			{
				return false;
			}
			return true;
		}
		public static bool operator !=(ASSphereCoord3D<LatLongType, ElevationType> leftOperand, ASSphereCoord3D<LatLongType, ElevationType> rightOperand)
		{
			if ((object)leftOperand != null)
			{
				return !((object)rightOperand != null && leftOperand.Compare(rightOperand) == 0);
			}
			
			return (object)rightOperand != null;
		}

		public static bool operator <(ASSphereCoord3D<LatLongType, ElevationType> leftOperand, ASSphereCoord3D<LatLongType, ElevationType> rightOperand)
		{
			// A null operand sorts before any non-null one, consistent with Compare returning 1
			// for a null other.
			if ((object)leftOperand != null)
			{
				return (object)rightOperand != null && leftOperand.Compare(rightOperand) < 0;
			}
			
			return (object)rightOperand != null;
		}
		public static bool operator >(ASSphereCoord3D<LatLongType, ElevationType> leftOperand, ASSphereCoord3D<LatLongType, ElevationType> rightOperand)
		{
			if ((object)leftOperand != null)
			{
				return (object)rightOperand == null || leftOperand.Compare(rightOperand) > 0;
			}
			
			return false;
		}
        #endregion
        #region Formatted string methods
        /// <summary>
        /// Returns the ASGeoPosition in the form LLLDDMMSSX
        /// </summary>
        /// <returns></returns>
        public string ToIcaoString()
        {
            string toReturn = CoordinateFormatHelper.GetIcaoCoordinateAsString(this);

            return toReturn;
        }

        /// <summary>
        /// Returns the ASGeoPosition as a string containing only DMS
        /// </summary>
        /// <param name="omitSeconds">If true, seconds are omitted</param>
        /// <returns></returns>
        public string ToDMSString(bool omitSeconds = false)
        {
            string toReturn = CoordinateFormatHelper.GetCoordinateAsDMSString(this,omitSeconds);

            return toReturn;
        }
        /// <summary>
        /// Returns the ASGeoPosition as a string containing DMS and hemisphere depending on format provided.
        /// </summary>
        /// <param name="format"></param>
        /// <returns></returns>
        public string ToFormatedString(ECoordinateFormat format)
        {
            var toReturn = CoordinateFormatHelper.ToFormatedString(this, format);
            return toReturn;
        }

        /// <summary>
        /// Returns latitude as a string containing DMS and hemisphere depending on format provided.
        /// </summary>
        /// <param name="format"></param>
        /// <returns></returns>
        public string LatitudeToFormatedString(ECoordinateFormat format)
        {
            var ret = CoordinateFormatHelper.LatitudeToFormatedString(this, format);
            return ret;
        }
        /// <summary>
        /// Returns longitude as a string containing DMS and hemisphere depending on format provided.
        /// </summary>
        /// <param name="format"></param>
        /// <returns></returns>
        public string LongitudeToFormatedString(ECoordinateFormat format)
        {
            var ret = CoordinateFormatHelper.LongitudeToFormatedString(this, format);
            return ret;
        }
        #endregion

        #region ISphericalCoordinate

        private static readonly double s_pihalfdegree = 0.017453292519943295;

        /// <summary>
        /// Cosine-approx ideal for calculating the distances from 2 points.
        /// </summary>
        public double CalcEquirectangularDistance(ISphericalCoordinate coord)
        {
            // Equirectangular approximation: the longitude difference is scaled by cos of the mean
            // latitude, and the result is R times the planar distance in radians. It grows less
            // accurate over long distances.
            double y1 = (coord.LongitudeInRadians - LongitudeInRadians) * Math.Cos((coord.LatitudeInRadians + LatitudeInRadians) / 2.0);
            double x1 = coord.LatitudeInRadians - LatitudeInRadians;
            // Using this radius gives the result in nautical miles.
            double R = 3440.06479;//earth radius in nautical miles
            double d = Math.Sqrt(y1 * y1 + x1 * x1) * R;
            return d;
        }

        public double LatitudeInRadians
        {
            get { return Latitude * s_pihalfdegree; }
        }
        public double LongitudeInRadians
        {
            get { return Longitude * s_pihalfdegree; }
        }

        #endregion

        #region IEqualityComparer<ISphericalCoordinate>

        public bool Equals(ISphericalCoordinate x, ISphericalCoordinate y)
        {
            if (x == null || y == null) return false;

            // double.Epsilon is the smallest positive double, so in practice this demands exact
            // equality.
            return Math.Abs(x.Latitude - y.Latitude) < double.Epsilon && Math.Abs(x.Longitude - y.Longitude) < double.Epsilon && Math.Abs(x.Elevation - y.Elevation) < double.Epsilon;
        }
        public int GetHashCode(ISphericalCoordinate obj)
        {
            // Lat and lon are rounded to four decimals, so values that Equals counts as equal also
            // hash alike.
            return ((int)(Math.Round(obj.Latitude*10000, 0)))+((int)(Math.Round(obj.Longitude * 10000, 0)));
        }
        #endregion
    }

	[Serializable]
	public class ASSphereCoord3D : ASSphereCoord3D<double, int?>
	{
		public static ASSphereCoord3D Origo
		{
			get { return s_Origo; }
		}

		public static ASSphereCoord3D NorthPole
		{
			get { return s_NorthPole;
			}
		}

		public static ASSphereCoord3D SouthPole
		{
			get { return s_SouthPole; }
		}

		/// <summary>
		/// These statics are of the derived type, and s_Origo here hides the base-class field of
		/// the same name.
		/// </summary>
		private static ASSphereCoord3D s_NorthPole = new ASSphereCoord3D(90, 0, 0);
		private static ASSphereCoord3D s_SouthPole = new ASSphereCoord3D(-90, 0, 0);
		private static ASSphereCoord3D s_Origo = new ASSphereCoord3D(0, 0, 0);

		public ASSphereCoord3D()
		{
		}

		public ASSphereCoord3D(double latitude, double longitude, int? elevation):base(latitude, longitude, elevation)
		{
		}

		public double LongitudeAsDouble
		{
			get{return m_Longitude;}
			set{m_Longitude=value;}
			
		}

		public double LatitudeAsDouble
		{
			get{return m_Latitude;}
			set{m_Latitude=value;}
			
		}

		public Int32? ElevationAsInt
		{
			get { return m_Elevation; }
			set { m_Elevation = value; }
		}
	}
}
