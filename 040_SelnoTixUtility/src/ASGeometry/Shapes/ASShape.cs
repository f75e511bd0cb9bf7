using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Types;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Utility.ASGeometry.Shapes
{
    /// <summary>
    /// Number of dimensions a shape spans: positions 0, curves 1, surfaces 2.
    /// </summary>
    public enum ShapeDimensionType
    {
        ZeroDimension,
        OneDimension,
        TwoDimension
    }

    /// <summary>
    /// Base of every geometric shape: positions, curves and surfaces.
    /// </summary>
    [Serializable]
    public abstract class ASShape
    {
        public abstract ShapeDimensionType ShapeDimension { get; }
        public abstract ASBoundingBox ComputeBoundingBox { get; }
        public abstract ASPoint ComputeCenterPoint { get; }
        public abstract double ComputeRadius { get; }
        public abstract string ToWKTString();

        /// <summary>
        /// Whether the shape lies on the sphere; by default that of its centre point.
        /// </summary>
        public virtual bool IsBoundarySpherical()
        {
            return ComputeCenterPoint.IsSpherical;
        }

        /// <summary>
        /// Distance between the centre points of both shapes (3D or 2D).
        /// </summary>
        public virtual double ComputeDistance(ASShape other, bool b3DDistance = true)
        {
            return b3DDistance
                ? ComputeCenterPoint.CalculateDistance(other.ComputeCenterPoint)
                : ComputeCenterPoint.Calculate2DDistance(other.ComputeCenterPoint);
        }

        /// <summary>
        /// The shape as a WGS 84 (SRID 4326, the default of Parse) geography, read from its WKT text.
        /// </summary>
        public virtual SqlGeography GetGeography
        {
            get { return SqlGeography.Parse(ToWKTString()); }
        }
    }

    /// <summary>
    /// A one-dimensional shape: segment, polyline, arc.
    /// </summary>
    [Serializable]
    public abstract class ASCurveShape : ASShape
    {
        public enum CurveShapeType
        {
            Segment,
            Polyline,
            Arc,
            Composite,
            Spline
        }

        public abstract CurveShapeType CurveShape { get; }
        public abstract double Length { get; }
        public override ShapeDimensionType ShapeDimension => ShapeDimensionType.OneDimension;

        public abstract bool Intersects(ASPosition pos, double tolerance = double.Epsilon);
        public abstract bool Intersects(ASSegment other, double tolerance = double.Epsilon);
        public abstract bool Intersects(ASSegment other, ref ASPoint intersectionPoint, double tolerance = double.Epsilon);
        public abstract bool CalculateIntersectionPoints(ASCurveShape other, ref List<ASPoint> intersectionPoints, double tolerance = double.Epsilon);
        public abstract ASPoint CalculateIntermediatePoint(double proportion);
        public abstract ASPoint CalculateClosestIntermediatePoint(ASPoint target, out double distance);
    }

    /// <summary>
    /// A two-dimensional shape: polygon, ellipse, set of surfaces.
    /// </summary>
    [Serializable]
    public abstract class ASSurface : ASShape
    {
        public override ShapeDimensionType ShapeDimension => ShapeDimensionType.TwoDimension;

        /// <summary>Point inside or on the border (within tolerance).</summary>
        public abstract bool IsInside(ASPoint point, double tolerance = double.Epsilon);
        /// <summary>Point inside and not on the border.</summary>
        public abstract bool IsEnclosed(ASPoint point, double tolerance = double.Epsilon);
        public abstract double ComputeArea { get; }
        public abstract double ComputeBoundaryLength { get; }
        /// <summary>Points where the segment crosses the border, in order along the segment.</summary>
        public abstract IEnumerable<ASShape> ComputeBorderIntersections(ASSegment segment, double tolerance = double.Epsilon);
        public abstract bool CanIntersect(ASSegment segment);

        /// <summary>
        /// Reads a POLYGON as <see cref="ASPolygon"/>, a MULTIPOLYGON or GEOMETRYCOLLECTION as
        /// <see cref="ASSurfaceSet"/>.
        /// </summary>
        public static ASSurface FromWKT(string surfaceWKT)
        {
            if (surfaceWKT != null && surfaceWKT.TrimStart().StartsWith("POLYGON", StringComparison.OrdinalIgnoreCase))
            {
                return ASPolygon.FromWKT(surfaceWKT);
            }
            return ASSurfaceSet.FromWKT(surfaceWKT);
        }
    }
}
