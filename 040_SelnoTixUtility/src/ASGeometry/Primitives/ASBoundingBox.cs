using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;

namespace SelnoTix.Utility.ASGeometry.Primitives
{
	/// <summary>
	/// Represents a bounding box with coordinates and properties.
	/// </summary>
	[Serializable]
	public struct ASBoundingBox
	{
		#region Members

		private ASPoint m_LowerLeft;
		private ASPoint m_UpperRight;
		private bool m_IsCrossing180;

		#endregion

		#region Constructors

		/// <summary>
		/// Creates an instance of bounding box with specific coordinates.
		/// </summary>
		/// <param name="lowLeft">The bottom left coordinates.</param>
		/// <param name="upRight">The top right coordinates.</param>
		public ASBoundingBox( ICoordinate lowLeft, ICoordinate upRight )
		{
			m_IsCrossing180 = GetIsCrossing180( lowLeft, upRight );
			m_LowerLeft = GetLowerLeft( new ASPoint( lowLeft ), new ASPoint( upRight ), m_IsCrossing180 );
			m_UpperRight = GetUpperRight( new ASPoint( lowLeft ), new ASPoint( upRight ), m_IsCrossing180 );
		}
		/// <summary>
		/// Creates an instance of bounding box with tow specific points.
		/// </summary>
		/// <param name="lowLeft">One point of the bounding box.</param>
		/// <param name="upRight">The second point of the bounding box.</param>
		public ASBoundingBox( ASPoint lowLeft, ASPoint upRight )
		{
			m_IsCrossing180 = GetIsCrossing180( lowLeft.Coordinate, upRight.Coordinate );
			m_LowerLeft = GetLowerLeft( lowLeft, upRight, m_IsCrossing180 );
			m_UpperRight = GetUpperRight( lowLeft, upRight, m_IsCrossing180 );
		}

		#endregion

		#region Methods

		/// <summary>
		/// When crossing, the corners are swapped in longitude: the lower-left gets the larger
		/// (east) longitude and keeps the minimum latitude, so LowerLeft.Longitude &gt;
		/// UpperRight.Longitude and IsSphericalRevolved is true.
		/// </summary>
		private static ASPoint GetLowerLeft( ASPoint point1, ASPoint point2, bool isCrossing180 )
		{
			if( isCrossing180 )
			{
				ASPoint lowerLeft = ASPoint.GetLowerLeft( new ASPoint( point1 ), new ASPoint( point2 ) );
				ASPoint upperRight = ASPoint.GetUpperRight( new ASPoint( point1 ), new ASPoint( point2 ) );
				// The result is a 2D sphere coordinate, so any elevation of the inputs is dropped
				// for a crossing box.
				ASSphereCoord2D coord = new ASSphereCoord2D( lowerLeft.Coordinate.Latitude, upperRight.Coordinate.Longitude );
				return new ASPoint( coord );
			}
			else
				return ASPoint.GetLowerLeft( new ASPoint( point1 ), new ASPoint( point2 ) );
		}
		/// <summary>
		/// When crossing, the plain upper-right point already holds the maximum latitude and the
		/// east longitude that the revolved box uses as its left edge.
		/// </summary>
		private static ASPoint GetUpperLeft( ASPoint point1, ASPoint point2, bool isCrossing180 )
		{
			if( isCrossing180 )
			{
				ASPoint upperRight = ASPoint.GetUpperRight( new ASPoint( point1 ), new ASPoint( point2 ) );
				return upperRight;
			}
			else
				return ASPoint.GetUpperLeft( new ASPoint( point1 ), new ASPoint( point2 ) );
		}
		/// <summary>
		/// Mirror of GetLowerLeft: maximum latitude paired with the smaller (west) longitude when
		/// crossing.
		/// </summary>
		private static ASPoint GetUpperRight( ASPoint point1, ASPoint point2, bool isCrossing180 )
		{
			if( isCrossing180 )
			{
				ASPoint lowerLeft = ASPoint.GetLowerLeft( new ASPoint( point1 ), new ASPoint( point2 ) );
				ASPoint upperRight = ASPoint.GetUpperRight( new ASPoint( point1 ), new ASPoint( point2 ) );
				ASSphereCoord2D coord = new ASSphereCoord2D( upperRight.Coordinate.Latitude, lowerLeft.Coordinate.Longitude );
				return new ASPoint( coord );
			}
			else
				return ASPoint.GetUpperRight( new ASPoint( point1 ), new ASPoint( point2 ) );
		}
		private static ASPoint GetLowerRight( ASPoint point1, ASPoint point2, bool isCrossing180 )
		{
			if( isCrossing180 )
			{
				ASPoint lowerLeft = ASPoint.GetLowerLeft( new ASPoint( point1 ), new ASPoint( point2 ) );
				return lowerLeft;
			}
			else
				return ASPoint.GetLowerRight( new ASPoint( point1 ), new ASPoint( point2 ) );
		}

		/// <summary>
		/// Treats two longitudes of opposite sign as spanning the date line only when the arc
		/// through ±180 is under 150 degrees. Example: 170 and -170 give 10 + 10 = 20, so crossing;
		/// 10 and -10 give 170 + 170 = 340, so not. Null or non-spherical input is never crossing.
		/// </summary>
		private static bool GetIsCrossing180( ICoordinate lowLeft, ICoordinate upRight )
		{
			if( lowLeft == null || upRight == null || lowLeft.IsSpherical == false || upRight.IsSpherical == false )
			{
				return false;
			}
			else
			{
				if( lowLeft.Longitude > 0 && upRight.Longitude < 0 )
				{
					double distFromZero = 180 - lowLeft.Longitude;
					double totalDist = 180 + upRight.Longitude;
					return distFromZero + totalDist < 150;
				}
				else if( upRight.Longitude > 0 && lowLeft.Longitude < 0 )
				{
					double distFromZero = 180 - upRight.Longitude;
					double totalDist = 180 + lowLeft.Longitude;
					return distFromZero + totalDist < 150;
				}
				else
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Extends the bounding box so that it includes a coordinate.
		/// </summary>
		/// <param name="point">The coordinate to include.</param>
		public bool IncludePoint( ICoordinate point )
		{
			// A default struct has no corners, so the first point seeds both of them.
			if( m_LowerLeft == null )
			{
				m_LowerLeft = new ASPoint( point );
			}
			if( m_UpperRight == null )
			{
				m_UpperRight = new ASPoint( point );
			}

			//Lower left calculation.
			bool isCrossing180 = GetIsCrossing180( m_LowerLeft.Coordinate, point );
			// Each step re-tests crossing against the current corner, since adding a point can
			// flip a box onto or off the date line.
			m_LowerLeft = GetLowerLeft( m_LowerLeft, new ASPoint( point ), isCrossing180 );

			//Upper right calculation.
			isCrossing180 = GetIsCrossing180( m_LowerLeft.Coordinate, m_UpperRight.Coordinate );
			// The upper right is rebuilt from the new lower left before the point is applied, so
			// both corners follow the same crossing orientation.
			m_UpperRight = GetUpperRight( m_LowerLeft, m_UpperRight, isCrossing180 );
			isCrossing180 = GetIsCrossing180( m_UpperRight.Coordinate, point );
			m_UpperRight = GetUpperRight( m_UpperRight, new ASPoint( point ), isCrossing180 );

			//Recalc lower left after upper right.
			isCrossing180 = GetIsCrossing180( m_LowerLeft.Coordinate, m_UpperRight.Coordinate );
			// The lower left is recomputed last because the upper-right step can change which
			// longitude counts as west.
			m_LowerLeft = GetLowerLeft( m_LowerLeft, m_UpperRight, isCrossing180 );

			//Recalc IsCrossing180 after bounding box size changed.
			m_IsCrossing180 = GetIsCrossing180( m_LowerLeft.Coordinate, m_UpperRight.Coordinate );

			// Always returns true.
			return true;
		}
		/// <summary>
		/// Extends the bounding box so that it includes a specific point.
		/// </summary>
		/// <param name="point">The point to include.</param>
		public bool IncludePoint( ASPoint point )
		{
			return IncludePoint( point.Coordinate );
		}
		/// <summary>
		/// Returns if a point is inside or not.
		/// </summary>
		/// <param name="point">The point to check.</param>
		/// <param name="b3D">Also check elevation.</param>
		public bool IsInside( ICoordinate point, bool b3D = false )
		{
			if( point.IsCartesian )
			{
				return IsCartesianInside( point, b3D );
			}
			else
			{
				return IsSphericalInside( point, b3D );
			}
		}
		/// <summary>
		/// Returns if a point is inside or not.
		/// </summary>
		/// <param name="point">The point to check.</param>
		/// <param name="b3D">Also check elevation.</param>
		public bool IsCartesianInside( ICoordinate point, bool b3D )
		{
			// Cartesian test is inclusive on every edge; Z is compared only when b3D is set.
			if( point.Vector2D.X < m_LowerLeft.Pos2D.X || point.Vector2D.X > m_UpperRight.Pos2D.X )
			{
				return false;
			}
			else if( point.Vector2D.Y < m_LowerLeft.Pos2D.Y || point.Vector2D.Y > m_UpperRight.Pos2D.Y )
			{
				return false;
			}
			else if( b3D == true && ( point.Vector3D.Z < m_LowerLeft.Pos3D.Z || point.Vector3D.Z > m_UpperRight.Pos3D.Z ) )
			{
				return false;
			}
			else
			{
				return true;
			}
		}
		/// <summary>
		/// Returns if a point is inside or not.
		/// </summary>
		/// <param name="point">The point to check.</param>
		/// <param name="b3D">Also check elevation.</param>
		public bool IsSphericalInside( ICoordinate point, bool b3D )
		{
			// For spherical coordinates X holds latitude and Y holds longitude.
			double lat = point.Vector2D.X;
			double lon = point.Vector2D.Y;
			double ele = point.Vector3D.Z;

			bool bInLat = m_LowerLeft.SpherePos2D.Latitude <= lat && m_UpperRight.SpherePos2D.Latitude >= lat;
			bool bInLon = m_LowerLeft.SpherePos2D.Longitude <= lon && m_UpperRight.SpherePos2D.Longitude >= lon;
			// In a revolved box the valid longitudes wrap around ±180, so a positive longitude
			// only has to lie east of the left edge and a negative one west of the right edge.
			if( !bInLon && IsSphericalRevolved )
			{
				if( Math.Sign( point.Vector2D.Y ) == 1 )
				{
					bInLon = m_LowerLeft.SpherePos2D.Longitude <= lon;
				}
				else
				{
					bInLon = m_UpperRight.SpherePos2D.Longitude >= lon;
				}
			}
			bool is2DInside = bInLat && bInLon;
			if( is2DInside == false )
			{
				return false;
			}
			else
			{
				if( b3D == false )
				{
					return true;
				}
				else if( point.Is3DCoordinate == false || m_LowerLeft.Is3DPoint == false || m_UpperRight.Is3DPoint == false )
				{
					return true;
				}
				else
				{
					return m_LowerLeft.SpherePos3D.Elevation <= point.Vector3D.Z &&
							m_UpperRight.SpherePos3D.Elevation >= point.Vector3D.Z;
				}
			}
		}
		/// <summary>
		/// Returns if a point is inside or not.
		/// </summary>
		/// <param name="segment">The segment to check.</param>
		/// <param name="b3D">Also check elevation.</param>
		public bool IsInside( ASSegment segment, bool b3D = false )
		{
			// Only the two end points are tested, so a segment counts as inside when both ends are
			// inside.
			return IsInside( segment.SourcePoint.Coordinate, b3D ) &&
				IsInside( segment.TargetPoint.Coordinate, b3D );
		}

		#endregion

		#region Properties

		/// <summary>
		/// Returns if the box is empty or not.
		/// </summary>
		public bool IsEmpty
		{
			get
			{
				// A box is empty only when both width and height are zero; a line-shaped box is
				// not empty.
				return Width <= Double.Epsilon && Height <= Double.Epsilon;
			}
		}
		/// <summary>
		/// Returns if the bounding box intersects the other bounding box.
		/// </summary>
		/// <param name="other">The other bounding box.</param>
		public bool Intersects( ASBoundingBox other )
		{
			if( this.IsEmpty || other.IsEmpty )
			{
				return false;
			}
			else
			{
				// If either box crosses the date line, negative longitudes of both boxes are
				// shifted by 360 so the two ranges can be compared on one continuous axis.
				// Example: -170 becomes 190.
				int plus = 0;
				if( this.IsCrossing180 == true )
				{
					plus = 360;
				}
				if( other.IsCrossing180 == true )
				{
					plus = 360;
				}

				// The latitude ranges overlap, edges included, when either box has an edge inside
				// the other.
				if( this.Top >= other.Bottom && this.Top <= other.Top ||
				   ( this.Bottom >= other.Bottom && this.Bottom <= other.Top ) ||
				   ( other.Top >= this.Bottom && other.Top <= this.Top ) ||
				   ( other.Bottom >= this.Bottom && other.Bottom <= this.Top ) )
				{
					double left = plus > 0 ? this.Left < 0 ? this.Left + plus : this.Left : this.Left;
					double right = plus > 0 ? this.Right < 0 ? this.Right + plus : this.Right : this.Right;
					double otherLeft = plus > 0 ? other.Left < 0 ? other.Left + plus : other.Left : other.Left;
					double otherRight = plus > 0 ? other.Right < 0 ? other.Right + plus : other.Right : other.Right;

					// The fourth case (otherRight inside this box) is already covered by the other
					// three.
					if( ( left >= otherLeft && left <= otherRight ) ||
					   ( right >= otherLeft && right <= otherRight ) ||
					   ( otherLeft >= left && otherLeft <= right ) )
					{
						return true;
					}
				}

				return false;
			}
		}
		/// <summary>
		/// Returns if that bounding box is around other one.
		/// </summary>
		/// <param name="other">The other bounding box to check.</param>
		public bool IsSurroundedBy( ASBoundingBox other )   //Parent
		{
			if( this.IsEmpty || other.IsEmpty )
			{
				return false;
			}
			else
			{
				int plus = 0;
				if( this.IsCrossing180 == true )
				{
					plus = 360;
				}
				if( other.IsCrossing180 == true )
				{
					plus = 360;
				}

				// Enclosure is strict: touching edges do not count as surrounded.
				if( other.Top > this.Top && other.Bottom < this.Bottom )
				{
					double left = plus > 0 ? this.Left < 0 ? this.Left + plus : this.Left : this.Left;
					double right = plus > 0 ? this.Right < 0 ? this.Right + plus : this.Right : this.Right;
					double otherLeft = plus > 0 ? other.Left < 0 ? other.Left + plus : other.Left : other.Left;
					double otherRight = plus > 0 ? other.Right < 0 ? other.Right + plus : other.Right : other.Right;

					if( otherLeft < left && otherRight > right )
					{
						return true;
					}
				}

				return false;
			}
		}
		/// <summary>
		/// Returns if the lower left longitude is greater than the upper right longitude.
		/// </summary>
		public bool IsSphericalRevolved
		{
			get { return m_LowerLeft.SpherePos2D.Longitude > m_UpperRight.SpherePos2D.Longitude; }
		}
		/// <summary>
		/// Returns if the bounding box crosses the 180th meridian.
		/// </summary>
		public bool IsCrossing180 { get { return m_IsCrossing180; } }
		/// <summary>
		/// Returns the upper left point of the bounding box.
		/// </summary>
		public ASPoint UpperLeft { get { return GetUpperLeft( m_LowerLeft, m_UpperRight, m_IsCrossing180 ); } }
		/// <summary>
		/// Returns the lower right point of the bounding box.
		/// </summary>
		public ASPoint LowerRight { get { return GetLowerRight( m_LowerLeft, m_UpperRight, m_IsCrossing180 ); } }
		/// <summary>
		/// Gets/Sets the lower left point of the bounding box.
		/// </summary>
		public ASPoint LowLeft
		{
			get
			{
				return m_LowerLeft;
			}
			set
			{
				// The setter puts the new point and the current upper right back into lower-left
				// and upper-right order and ignores crossing, and it leaves m_IsCrossing180
				// unchanged.
				m_LowerLeft = ASPoint.GetLowerLeft( value, m_UpperRight );
				m_UpperRight = ASPoint.GetUpperRight( value, m_UpperRight );
			}
		}
		/// <summary>
		/// Gets/Sets the upper right point of the bounding box.
		/// </summary>
		public ASPoint UpperRight
		{
			get
			{
				return m_UpperRight;
			}
			set
			{
				// The upper right is taken from the lower left before that is updated.
				m_UpperRight = ASPoint.GetUpperRight( m_LowerLeft, value );
				m_LowerLeft = ASPoint.GetLowerLeft( m_LowerLeft, value );
			}
		}
		/// <summary>
		/// Gets the left of the bounding box.
		/// </summary>
		public double Left
		{
			get
			{
				// Left and Right are longitudes (Y), while Top and Bottom are latitudes (X).
				return m_LowerLeft.Pos2D.Y;
			}
		}
		/// <summary>
		/// Gets the top of the bounding box.
		/// </summary>
		public double Top
		{
			get
			{
				return m_UpperRight.Pos2D.X;
			}
		}
		/// <summary>
		/// Gets the right of the bounding box.
		/// </summary>
		public double Right
		{
			get
			{
				return m_UpperRight.Pos2D.Y;
			}
		}
		/// <summary>
		/// Gets the bottom of the bounding box.
		/// </summary>
		public double Bottom
		{
			get
			{
				return m_LowerLeft.Pos2D.X;
			}
		}
		/// <summary>
		/// Gets the width of the bounding box.
		/// </summary>
		public double Width
		{
			get
			{
				if( m_UpperRight == null || m_LowerLeft == null )
				{
					return 0;
				}
				else
				{
					// For a revolved box this gives the difference across the prime meridian, not
					// the span through 180.
					return Math.Abs( m_UpperRight.Pos2D.Y - m_LowerLeft.Pos2D.Y );
				}
			}
		}
		/// <summary>
		/// Gets the height of the bounding box.
		/// </summary>
		public double Height
		{
			get
			{
				if( m_UpperRight == null || m_LowerLeft == null )
				{
					return 0;
				}
				else
				{
					return Math.Abs( m_UpperRight.Pos2D.X - m_LowerLeft.Pos2D.X );
				}
			}
		}
		/// <summary>
		/// Gets the center point of the bounding box.
		/// </summary>
		public ASPoint Center
		{
			get
			{
				if( m_LowerLeft == null )
				{
					// With no corners at all, a default point is returned.
					return m_UpperRight == null ? new ASPoint() : m_UpperRight;
				}
				else if( m_UpperRight != null )
				{
					return m_LowerLeft.CalculateMidPoint( m_UpperRight );
				}
				else
				{
					return m_LowerLeft;
				}
			}
		}

		#endregion
	}
}
