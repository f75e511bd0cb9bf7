using System;
using System.Collections.Generic;

using Microsoft.SqlServer.Types;
using SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes
{
    /// <summary>
    /// Stores the two endpoints in a GreatCircleArc. Length and intersection tests go through the
    /// SqlGeography from GetGeography.
    /// </summary>
    public class ASGreatCircleArc : ASCurveShape
    {
        GreatCircleArc m_Arc;

        #region Constructors (3)

        /// <summary>
        /// Empty constructor
        /// </summary>
        public ASGreatCircleArc()
        {
            m_Arc = new GreatCircleArc();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ASGreatCircleArc"/> class.
        /// </summary>
        /// <param name="coord1">The first coordinate of the spherical arc.</param>
        /// <param name="coord2">The second coordinate of the spherical arc.</param>
        public ASGreatCircleArc(ASSphereCoord2D<double> coord1, ASSphereCoord2D<double> coord2)
        {
            m_Arc = new GreatCircleArc(coord1, coord2);
        }

        public ASGreatCircleArc(ASSegment line)
        {
            m_Arc = new GreatCircleArc(line.SourcePoint.SpherePos2D, line.TargetPoint.SpherePos2D);
        }

        public override CurveShapeType CurveShape
        {
            get { return CurveShapeType.Arc; }
        }

        public override double Length
        {
            // The length comes from SqlGeography.STLength, in the units of the geography's spatial
            // reference.
            get { return GetGeography.STLength().Value; }
        }

        /// <summary>
        /// Determines whether [the arc] [intersects] [the specified point].
        /// </summary>
        /// <param name="point">The point.</param>
        /// <returns>
        ///   <c>true</c> if [the] [it] intersects [the specified point]; otherwise, <c>false</c>.
        /// </returns>
        public override bool Intersects(ASPosition point, double tolerance = double.Epsilon)
        {
            // The tolerance argument is not used; SqlGeography decides intersection by its own
            // rules.
            return GetGeography.STIntersects(point.GetGeography).Value;
        }

        public override bool Intersects(ASSegment other, double tolerance = double.Epsilon)
        {
            return GetGeography.STIntersects(other.GetGeography).Value;
        }

        /// <summary>
        /// Determines whether this arc intersects another gc arc and outputs the intersection point.
        /// </summary>
        /// <param name="other">The other arc.</param>
        /// <param name="intersectionPoint">The output</param>
        /// <returns>
        ///   <c>true</c> if it intersects the input arc; <c>false</c> otherwise.
        /// </returns>
        public override bool Intersects(ASSegment other, ref ASPoint intersectionPoint, double tolerance = double.Epsilon)
        {
            // STIntersection may return a multipoint or a line for overlapping arcs. Lat and Long
            // are set only when the result is a single point; otherwise the method returns false.
            SqlGeography intersection = GetGeography.STIntersection(other.GetGeography);

            if ((intersection != null && !intersection.IsNull) && !intersection.STIsEmpty())
            {
                if (!intersection.Lat.IsNull && !intersection.Long.IsNull)
                {
                    if (intersection.Z.IsNull)
                    {
                        intersectionPoint = new ASPoint(new ASSphereCoord2D<double>((double)intersection.Lat, (double)intersection.Long));
                    }
                    else
                    {
                        // The height is cast from double to int, so any fractional part is
                        // dropped.
                        intersectionPoint = new ASPoint(new ASSphereCoord3D((double)intersection.Lat, (double)intersection.Long, (int)(double)intersection.Z));
                    }
                    return true;
                }
            }
            // The ref output is cleared on every path that returns false.
            intersectionPoint = null;
            return false;
        }

        public bool IsArcIntersecting(ASGreatCircleArc ray, double tolerance)
        {
            return this.GetGeography.STIntersects(ray.GetGeography).Value;
        }

        public bool Intersects(ASGreatCircleArc ray, ref ASPoint intersectionPoint, double tolerance)
        {
            SqlGeography intersection = this.GetGeography.STIntersection(ray.GetGeography);

            if ((intersection != null && !intersection.IsNull) && !intersection.STIsEmpty())
            {
                if (!intersection.Lat.IsNull && !intersection.Long.IsNull)
                {
                    if (intersection.Z.IsNull)
                    {
                        intersectionPoint = new ASPoint(new ASSphereCoord2D<double>((double)intersection.Lat, (double)intersection.Long));
                    }
                    else
                    {
                        intersectionPoint = new ASPoint(new ASSphereCoord3D((double)intersection.Lat, (double)intersection.Long, (int)(double)intersection.Z));
                    }
                    return true;
                }
            }
            intersectionPoint = null;
            return false;
        }

        #endregion Constructors
        #region Methods (2)

        // Public Methods (2) 

        /// <summary>
        /// Calculates the set of intersection points of this arc and a curve.
        /// </summary>
        /// <param name="other">The other.</param>
        /// <param name="intersectionPoints">The intersection points.</param>
        /// <returns>
        ///   <c>true</c> if this arc intersects another curve; otherwise, <c>false</c>.
        /// </returns>
        public override bool CalculateIntersectionPoints(ASCurveShape other, ref List<ASPoint> intersectionPoints, double tolerance = double.Epsilon)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Calculates the position reached by travelling the specified proportion along this arc.
        /// </summary>
        /// <param name="proportion">The proportion.</param>
        /// <returns>the point</returns>
        public override ASPoint CalculateIntermediatePoint(double proportion)
        {
            throw new NotSupportedException();
        }

        public override ASPoint CalculateClosestIntermediatePoint(ASPoint target, out double distance)
        {
            throw new NotSupportedException();
        }

        public override ASBoundingBox ComputeBoundingBox
        {
            get { throw new NotSupportedException(); }
        }

        public override ASPoint ComputeCenterPoint
        {
            get { throw new NotSupportedException(); }
        }

        public GreatCircleArc InternalArc
        {
            get { return m_Arc; }
        }

        public override string ToWKTString()
        {
            // Both endpoints are written as a two-point LINESTRING, so a reader of the text sees a
            // plain line and no arc marker.
            return string.Format("LINESTRING ({0}, {1})", m_Arc.StartPos.ToWKTString(), m_Arc.EndPos.ToWKTString());
        }

        public override double ComputeRadius
        {
            get { throw new NotSupportedException(); }
        }

        public override bool IsBoundarySpherical()
        {
            return true;
        }

        #endregion Methods
    }
}
