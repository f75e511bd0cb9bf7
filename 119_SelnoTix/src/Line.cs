/*
 * Models a segment between two clsPosition points, treating latitude as X, longitude as Y and
 * elevation as Z. Every geometric member rebuilds the direction from the vector property, so
 * changes made through the From and To setters take effect at once. Length, Angle and the
 * comparison methods call isValid first and throw on an unusable line, but they do not check the
 * argument segment. Intersects combines the side test with the endpoint-touch test, and both
 * compare against the shared m_Epsilon.
 */
using System;
using System.Linq;
using SelnoTix.Legacy.Navigation;

namespace SelnoTix
{
	public class Line
	{
		public Line()
		{
			// Leaves the line invalid until both endpoints are set.
			m_From = null;
			m_To = null;
		}

		public Line(clsPosition from, clsPosition to)
		{
			// Only the same reference is rejected, so two distinct objects with equal coordinates
			// still give a zero-length line.
			if ((object)from == (object)to)
			{
				throw new Exception();
			}
			this.m_From = from;
			this.m_To = to;
		}

        public clsPosition From
		{
			get { return m_From; }
			set { m_From = value; }
		}

        public clsPosition To
		{
			get { return m_To; }
			set { m_To = value; }
		}

        public clsPosition LowerLeft
		{
			// Takes the per-axis minimum, so the corner may match neither endpoint; for example,
			// (3,1) and (1,4) give (1,1).
			get { return new clsPosition(Math.Min(m_From.Latitude, m_To.Latitude), Math.Min(m_From.Longitude, m_To.Longitude)) { Elevation = Math.Min(m_From.Elevation, m_To.Elevation) }; }
		}
		
		public clsPosition UpperRight
		{
			get { return new clsPosition(Math.Max(m_From.Latitude, m_To.Latitude), Math.Max(m_From.Longitude, m_To.Longitude)) { Elevation = Math.Max(m_From.Elevation, m_To.Elevation) }; }
		}

		public double Length
		{
			get
			{
				if (!isValid())
				{
					throw new Exception();
				}
				return vector.Magnitude;
			}
		}

		public double Angle
		{
			get
			{
				if (!isValid())
				{
					throw new Exception();
				}
				return vector.Angle(Vector3.xAxis);
			}
		}

		public virtual bool GetIntersectionPoint(Line line, ref clsPosition intersectionPoint)
		{
			if (!isValid())
			{
				throw new Exception();
			}
			// Works in the latitude/longitude plane only, and delta is near zero for parallel
			// directions, so overlapping colinear segments also return false.
			double dx1 = m_To.Latitude - m_From.Latitude;
			double dy1 = m_To.Longitude - m_From.Longitude;
			double dx2 = line.m_To.Latitude - line.m_From.Latitude;
			double dy2 = line.m_To.Longitude - line.m_From.Longitude;
			double delta = dx1 * dy2 - dy1 * dx2;
			if (Math.Abs(delta) < m_Epsilon) 
				// parallel lines
				return false;
			double dx = line.m_From.Latitude - m_From.Latitude;
			double dy = line.m_From.Longitude - m_From.Longitude;
			// s is the fraction along this segment and t the fraction along the other. For
			// example, (0,0)-(2,0) against (1,-1)-(1,1) gives delta=4, s=t=0.5 and the point
			// (1,0).
			double s = (dx * dy2 - dy * dx2) / delta;
			if (s < 0.0 || s > 1.0)
				return false;
			double t = (dx * dy1 - dy * dx1) / delta;
			if (t < 0.0 || t > 1.0)
				return false;
			// No elevation is passed for the point.
			intersectionPoint = new clsPosition(m_From.Latitude + s * dx1, m_From.Longitude + s * dy1);
			return true;
		}

		public virtual bool Intersects(Line line)
		{
			if (!isValid())
			{
				throw new Exception();
			}
			//Supports endpoint intersection
			var bo = counterClockWise(line.m_From);
			var cmpOwn = counterClockWise(line.m_To);
			var otherRot = line.counterClockWise(m_From);
			var otherCompare = line.counterClockWise(m_To);
			if ((bo != cmpOwn) && (otherRot != otherCompare))
			{
				return true;
			}
			// A point exactly on a line reads as false in counterClockWise, so touching cases are
			// caught by these checks instead.
			return isPointAtLine(line.m_From) || isPointAtLine(line.m_To) || line.isPointAtLine(m_From) || line.isPointAtLine(m_To);
		}

		protected virtual bool isPointAtLine(clsPosition pos)
		{
			if ((Math.Abs(pos.Latitude - m_From.Latitude) < m_Epsilon) && (Math.Abs(pos.Longitude - m_From.Longitude) < m_Epsilon ))
			{
				return true;
			}
			if ((Math.Abs(pos.Latitude - m_To.Latitude) < m_Epsilon) && (Math.Abs(pos.Longitude - m_To.Longitude) < m_Epsilon))
			{
				return true;
			}
			// The cross product includes elevation, and its magnitude grows with the segment
			// length.
			Vector3 check = new Vector3(pos.Latitude - m_From.Latitude, pos.Longitude - m_From.Longitude, pos.Elevation - m_From.Elevation);
			Vector3 cross = vector;
			cross = cross.CrossProduct(check);
			clsPosition low = LowerLeft;
			clsPosition high = UpperRight;
			// The box limits the infinite line to the segment, comparing latitude and longitude
			// inclusively.
			return cross.Magnitude < m_Epsilon && pos.Latitude >= low.Latitude && pos.Latitude <= high.Latitude && pos.Longitude >= low.Longitude && pos.Longitude <= high.Longitude;
		}

		public virtual bool IsColinear(Line line)
		{
			if (!isValid())
			{
				throw new Exception();
			}
			// Colinear: the directions are parallel, either way round, and the other segment
			// starts on this segment's line.
			Vector3 offset = new Vector3(line.m_From.Latitude - m_From.Latitude, line.m_From.Longitude - m_From.Longitude, line.m_From.Elevation - m_From.Elevation);
			return vector.CrossProduct(line.vector).Magnitude < m_Epsilon && vector.CrossProduct(offset).Magnitude < m_Epsilon;
		}

		protected virtual bool counterClockWise(clsPosition pos)
		{
			Vector3 condition = new Vector3(m_To.Latitude - pos.Latitude, m_To.Longitude - pos.Longitude, 0);
			Vector3 crossProduct = vector.CrossProduct(condition);
			// The Z component depends only on latitude and longitude.
			return Math.Sign(crossProduct.Z) < 0;
		}

		protected virtual double dotProduct(Line line)
		{
			Vector3 otherVector = new Vector3(line.m_To.Latitude - line.m_From.Latitude, line.m_To.Longitude - line.m_From.Longitude, 0);
			return vector.DotProduct(otherVector);
		}

		protected virtual Vector3 vector
		{
			get { return new Vector3(m_To.Latitude - m_From.Latitude, m_To.Longitude - m_From.Longitude, m_To.Elevation - m_From.Elevation); }
		}

		protected virtual bool isValid()
		{
			// The casts to object make these reference comparisons.
			return (object)m_From != null && (object)m_To != null && (object)m_From != (object)m_To;
		}
		private clsPosition m_From;
        private clsPosition m_To;
		// Above the rounding of the Single coordinates, so touching and parallel checks allow for it.
		private static double m_Epsilon = 1e-4;
	}
}
