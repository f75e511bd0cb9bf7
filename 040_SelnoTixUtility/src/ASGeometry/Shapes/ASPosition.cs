/*
 * Turns SQL Server spatial point values into point shapes, and models single positions and sets of
 * positions. The ASPosition factory methods look at the value's geometry type. A Point becomes one
 * ASPosition2D or ASPosition3D, depending on whether it has a Z value. A MultiPoint is passed to
 * ASPositionSet, which calls back into ASPosition for each element and gathers the results into
 * one set. ASPosition2D and ASPosition3D wrap one ASPoint and forward every coordinate view to it.
 * ASPositionSet stores its members in a TileCollection and recomputes its centre, bounds and
 * radius from them on every read.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Collections;
using Microsoft.SqlServer.Types;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Utility.ASGeometry.Shapes
{
    /// <summary>
    /// Abstract base for zero-dimensional shapes; subclasses supply the coordinate views and say
    /// whether they hold one position or many.
    /// </summary>
    [Serializable()]
    public abstract class ASPosition : ASShape
    {
        #region Enum declarations

        /// <summary>
        /// Lets callers tell one position from a set without type checks: the 2D and 3D classes
        /// report SinglePosition and ASPositionSet reports MultiPosition.
        /// </summary>
        public enum PositionShapeType
        {
            SinglePosition,
            MultiPosition
        };

        #endregion

        #region Public Methods

        /// <summary>
        /// Reads geographic values, so the coordinates come from Lat, Long and, if present, Z. The
        /// result is an enumerable: one element for a Point or a MultiPoint, and none for any other
        /// type, such as a LineString.
        /// </summary>
        public static IEnumerable<ASShape> FromGeography(SqlGeography geography)
        {
            switch ((string)geography.STGeometryType())
            {
                case "Point":
                    {
                        // HasZ picks the 3D class so that elevation is kept; without Z the result
                        // carries only latitude and longitude.
                        if (geography.HasZ)
                            return new[] { new ASPosition3D(new ASSphereCoord3D<double, double>(geography.Lat.Value, geography.Long.Value, geography.Z.Value)) };
                        else
                            return new[] { new ASPosition2D(new ASSphereCoord2D<double>(geography.Lat.Value, geography.Long.Value)) };
                    }
                // ASPositionSet.FromGeography calls this method again for each member point. The
                // whole MultiPoint still comes back as one ASPositionSet, not as separate
                // positions.
                case "MultiPoint":
                    {
                        return ASPositionSet.FromGeography(geography);
                    }
                default:
                    return new ASShape[0];
            }
        }

        /// <summary>
        /// Planar counterpart of FromGeography: STX and STY (and Z) fill Cartesian coordinates
        /// instead of sphere coordinates, and the dispatch on type is the same.
        /// </summary>
        public static IEnumerable<ASShape> FromGeometry(SqlGeometry geometry)
        {
            switch ((string)geometry.STGeometryType())
            {
                case "Point":
                    {
                        if (geometry.HasZ)
                            return new ASPosition3D[] { new ASPosition3D(new ASCoord3D<double>(geometry.STX.Value, geometry.STY.Value, geometry.Z.Value)) };
                        else
                            return new ASPosition2D[] { new ASPosition2D(new ASCoord2D<double>(geometry.STX.Value, geometry.STY.Value)) };
                    }
                case "MultiPoint":
                    {
                        return ASPositionSet.FromGeometry(geometry);
                    }
                default:
                    return new ASShape[0];
            }
        }



        #endregion

        /// <summary>
        /// A single position has no extent, so its radius is fixed at zero. ASPositionSet overrides
        /// the radius with a value computed from its members.
        /// </summary>
        public override ShapeDimensionType ShapeDimension { get { return ShapeDimensionType.ZeroDimension; } }
        public override double ComputeRadius { get { return 0.0; } }

        public abstract ASPosition.PositionShapeType ShapeType { get; }

        /// <summary>
        /// Each subclass must supply all of these views. The double and long pairs differ only in
        /// the numeric type of the coordinate.
        /// </summary>
        public abstract ASCoord2D<double> Pos2D { get; }
        public abstract ASCoord2D<long> Pos2D_i { get; }
        public abstract ASCoord3D<double> Pos3D { get; }
        public abstract ASCoord3D<long> Pos3D_i { get; }
        public abstract ASSphereCoord2D<double> SpherePos2D { get; }
        public abstract ASSphereCoord3D<double, double> SpherePos3D { get; }
    }


    [Serializable()]
    public class ASPosition2D : ASPosition
    {
        /// <summary>
        /// Shared instances built once from the pole constants in ASSphereCoord2D; every caller of
        /// NorthPole or SouthPole gets the same object.
        /// </summary>
        private static readonly ASPosition2D s_SouthPole = new ASPosition2D(ASSphereCoord2D.SouthPole);
        private static readonly ASPosition2D s_NorthPole = new ASPosition2D(ASSphereCoord2D.NorthPole);
        public static ASPosition2D NorthPole
        {
            get { return s_NorthPole; }
        }
        public static ASPosition2D SouthPole
        {
            get { return s_SouthPole; }
        }

        /// <summary>
        /// Starts as a default ASPoint, so a position made with the parameterless constructor still
        /// answers every coordinate query.
        /// </summary>
        private ASPoint m_Point = new ASPoint();

        public ASPosition2D() { }
        public ASPosition2D(ASPoint point)
        {
            m_Point = point;
        }

        /// <summary>
        /// Takes any ICoordinate without checking its dimension, unlike the matching ASPosition3D
        /// constructor.
        /// </summary>
        public ASPosition2D(ICoordinate coord)
        {
            m_Point = new ASPoint(coord);
        }

        public ASPoint Position
        {
            get { return m_Point; }
        }

        public override ASCoord2D<double> Pos2D { get { return m_Point.Pos2D; } }
        public override ASCoord2D<long> Pos2D_i { get { return m_Point.Pos2D_i; } }
        public override ASCoord3D<double> Pos3D { get { return m_Point.Pos3D; } }
        public override ASCoord3D<long> Pos3D_i { get { return m_Point.Pos3D_i; } }
        public override ASSphereCoord2D<double> SpherePos2D { get { return m_Point.SpherePos2D; } }
        /// <summary>
        /// The long sphere views are not part of the abstract base, so they can only be reached
        /// through the concrete class.
        /// </summary>
        public ASSphereCoord2D<long> SpherePos2D_i { get { return m_Point.SpherePos2D_i; } }
        public override ASSphereCoord3D<double, double> SpherePos3D { get { return m_Point.SpherePos3D; } }
        public ASSphereCoord3D<long, long> SpherePos3D_i { get { return m_Point.SpherePos3D_i; } }

        public override ASPosition.PositionShapeType ShapeType { get { return PositionShapeType.SinglePosition; } }

        /// <summary>
        /// A single point is its own bounding box, with both corners equal, and its own centre.
        /// </summary>
        public override ASBoundingBox ComputeBoundingBox { get { return new ASBoundingBox(m_Point, m_Point); } }
        public override ASPoint ComputeCenterPoint { get { return m_Point; } }

        public override string ToWKTString()
        {
            // Wraps the point's own WKT coordinate text in the POINT tag.
            return String.Format("POINT ({0})", m_Point.ToWKTString());
        }

        public override bool IsBoundarySpherical()
        {
            return m_Point.IsSpherical;
        }
    }

    [Serializable()]
    public class ASPosition3D : ASPosition
    {
        /// <summary>
        /// Pole instances built from the 3D sphere constants. Unlike the 2D ones these fields are
        /// not readonly, but only the getters below expose them.
        /// </summary>
        private static ASPosition3D s_NorthPole = new ASPosition3D(ASSphereCoord3D.NorthPole);
        public static ASPosition3D NorthPole { get { return s_NorthPole; } }

        private static ASPosition3D s_SouthPole = new ASPosition3D(ASSphereCoord3D.SouthPole);
        public static ASPosition3D SouthPole { get { return s_SouthPole; } }

        private ASPoint m_Point = new ASPoint();

        public ASPosition3D()
        {
        }

        public ASPosition3D(ASPoint point)
        {
            m_Point = point;
        }

        /// <summary>
        /// Rejects 2D coordinates with ArgumentException, so a 3D position always starts from a
        /// coordinate that reports itself as 3D.
        /// </summary>
        public ASPosition3D(ICoordinate pos)
        {
            if (!pos.Is3DCoordinate)
            {
                throw new ArgumentException("Illegal coordinate specified for 3D position shape.");
            }
            m_Point = new ASPoint(pos);
        }

        /// <summary>
        /// Accepts the non-generic ASSphereCoord3D type, which the pole fields above rely on.
        /// </summary>
        public ASPosition3D(ASSphereCoord3D pos)
        {
            m_Point = new ASPoint(pos);
        }

        public ASPoint Position
        {
            get { return m_Point; }
        }

        public override ASCoord2D<double> Pos2D { get { return m_Point.Pos2D; } }
        public override ASCoord2D<long> Pos2D_i { get { return m_Point.Pos2D_i; } }
        public override ASCoord3D<double> Pos3D { get { return m_Point.Pos3D; } }
        public override ASCoord3D<long> Pos3D_i { get { return m_Point.Pos3D_i; } }
        public override ASSphereCoord2D<double> SpherePos2D { get { return m_Point.SpherePos2D; } }
        public ASSphereCoord2D<long> SpherePos2D_i { get { return m_Point.SpherePos2D_i; } }
        public override ASSphereCoord3D<double, double> SpherePos3D { get { return m_Point.SpherePos3D; } }
        public ASSphereCoord3D<long, long> SpherePos3D_i { get { return m_Point.SpherePos3D_i; } }

        public override ASPosition.PositionShapeType ShapeType { get { return PositionShapeType.SinglePosition; } }

        public override ASBoundingBox ComputeBoundingBox { get { return new ASBoundingBox(m_Point, m_Point); } }
        public override ASPoint ComputeCenterPoint { get { return m_Point; } }

        public override string ToWKTString()
        {
            return String.Format("POINT ({0})", m_Point.ToWKTString());
        }

        public override bool IsBoundarySpherical()
        {
            return m_Point.IsSpherical;
        }


    }

    /// <summary>
    /// An ASPoint that remembers the position it was built from, so code that works on plain points
    /// can get back to the original shape.
    /// </summary>
    [Serializable()]
    public class ASPositionPoint : ASPoint
    {
        private ASPosition m_Position;
        /// <summary>
        /// The base point takes X and Y from the 2D view. Z is taken only from an ASPosition3D and
        /// is 0.0 for any other position, including a set.
        /// </summary>
        public ASPositionPoint(ASPosition position)
            : base(position.Pos2D.X, position.Pos2D.Y, position is ASPosition3D ? (position as ASPosition3D).Pos3D.Z : 0.0)
        {
            m_Position = position;
        }

        public ASPosition Position { get { return m_Position; } }
    }

    [Serializable()]
    public class ASPositionSet : ASPosition, IEnumerable<ASPosition>
    {
        /// <summary>
        /// Holds the member positions. Enumeration, counting and every derived value below read
        /// from this collection.
        /// </summary>
        private TileCollection<ASPosition> m_Tiles = null;

        /// <summary>
        /// Each constructor makes its own collection, so sets never share storage.
        /// </summary>
        public ASPositionSet()
        {
            m_Tiles = new TileCollection<ASPosition>(100L);
        }

        public ASPositionSet(ASPosition newPosition)
        {
            m_Tiles = new TileCollection<ASPosition>(100L);
            m_Tiles.Add(newPosition);
        }

        public static IEnumerable<ASShape> FromGeography(SqlGeography geography)
        {
            // Checks the type again so that a direct call with a non-MultiPoint value returns an
            // empty result instead of a set.
            if ((string)geography.STGeometryType() != "MultiPoint")
                return Enumerable.Empty<ASShape>();

            ASPositionSet newShape = new ASPositionSet();
            // STGeometryN is 1-based, so the loop runs from 1 to the element count inclusive.
            int numElements = Convert.ToInt32((long)geography.STNumGeometries());
            for (int iter = 1; iter <= numElements; ++iter)
            {
                var results = ASPosition.FromGeography(geography.STGeometryN(iter));
                // Elements that are not points return no shapes and are skipped, so a bad element
                // does not stop the conversion.
                if (results.Count() > 0)
                {
                    foreach (ASShape shape in results)
                    {
                        newShape.Add(shape as ASPosition);
                    }
                }
            }
            // Only return 1 shape since the logic here is that this shape is actually a MULTIPOINT, which
            // would be 1 overall geometry as opposed to a collection of more than one geometry
            return Enumerable.Repeat((ASShape)newShape, 1);
        }

        public static IEnumerable<ASShape> FromGeometry(SqlGeometry geometry)
        {
            if ((string)geometry.STGeometryType() != "MultiPoint")
                return Enumerable.Empty<ASShape>();

            ASPositionSet newShape = new ASPositionSet();
            // Same 1-based walk as the geography version, with planar conversion of each element.
            int numElements = Convert.ToInt32((long)geometry.STNumGeometries());
            for (int iter = 1; iter <= numElements; ++iter)
            {
                var results = ASPosition.FromGeometry(geometry.STGeometryN(iter));
                if (results.Count() > 0)
                {
                    foreach (ASShape shape in results)
                    {
                        newShape.Add(shape as ASPosition);
                    }
                }
            }
            // Only return 1 shape since the logic here is that this shape is actually a MULTIPOINT, which
            // would be 1 overall geometry as opposed to a collection of more than one geometry
            return Enumerable.Repeat((ASShape)newShape, 1);
        }

        /// <summary>
        /// Returns whatever the tile collection reports for the insertion; this class adds no
        /// checks of its own.
        /// </summary>
        public bool Add(ASPosition newPosition)
        {
            return m_Tiles.Add(newPosition);
        }

        public bool Remove(ASPosition existingPosition)
        {
            return m_Tiles.Remove(existingPosition);
        }

        public bool Clear()
        {
            return m_Tiles.Clear();
        }

        /// <summary>
        /// Counts positions through PositionCount instead of the number of tiles.
        /// </summary>
        public int Count { get { return m_Tiles.PositionCount; } }

        public IEnumerator<ASPosition> GetEnumerator()
        {
            return m_Tiles.GetEnumerator();
        }

        /// <summary>
        /// Every coordinate view recomputes the mean centre, so each read loops over all members.
        /// On an empty or mixed set it throws ASGeometryException.
        /// </summary>
        public override ASCoord2D<double> Pos2D { get { return ComputeCenterPoint.Pos2D; } }
        public override ASCoord2D<long> Pos2D_i { get { return ComputeCenterPoint.Pos2D_i; } }
        public override ASCoord3D<double> Pos3D { get { return ComputeCenterPoint.Pos3D; } }
        public override ASCoord3D<long> Pos3D_i { get { return ComputeCenterPoint.Pos3D_i; } }
        public override ASSphereCoord2D<double> SpherePos2D { get { return ComputeCenterPoint.SpherePos2D; } }
        public override ASSphereCoord3D<double, double> SpherePos3D { get { return ComputeCenterPoint.SpherePos3D; } }

        public override ASPosition.PositionShapeType ShapeType { get { return PositionShapeType.MultiPosition; } }
        public override ShapeDimensionType ShapeDimension { get { return ShapeDimensionType.ZeroDimension; } }

        /// <summary>
        /// Builds the box from the centre of each member.
        /// </summary>
        public override ASBoundingBox ComputeBoundingBox
        {
            get
            {
                // Null marks "no member seen yet". The first member sets both corners, and an
                // empty set returns a default ASBoundingBox.
                ASBoundingBox? result = null;
                foreach (ASPosition position in m_Tiles)
                {
                    if (!result.HasValue)
                        result = new ASBoundingBox(position.ComputeCenterPoint, position.ComputeCenterPoint);
                    else
                    {
                        // ASBoundingBox is a value type, so IncludePoint has to work on a local
                        // copy, which is then written back. Calling it on result.Value would
                        // change a temporary copy and lose the update.
                        var boundingBox = result.Value;
                        boundingBox.IncludePoint(position.ComputeCenterPoint);
                        result = boundingBox;
                    }
                }
                return result ?? new ASBoundingBox();
            }
        }
        /// <summary>
        /// Averages the member centres one component at a time. Spherical members add latitude,
        /// longitude and elevation; planar members add X, Y and Z. Example: planar points (0,0,0)
        /// and (2,4,6) give (1,2,3).
        /// </summary>
        public override ASPoint ComputeCenterPoint
        {
            get
            {
                double x = 0;
                double y = 0;
                double z = 0;

                long count = 0;
                // Null until the first member is read. That member decides whether the whole set
                // is treated as spherical or planar.
                bool? isSpherical = null;

                foreach (ASPosition position in m_Tiles)
                {
                    // Later members are added only if their kind matches the first member's kind.
                    if (isSpherical.HasValue && position.ComputeCenterPoint.IsSpherical == isSpherical)
                    {
                        if (isSpherical.Value)
                        {
                            x += position.ComputeCenterPoint.SpherePos3D.Latitude;
                            y += position.ComputeCenterPoint.SpherePos3D.Longitude;
                            z += position.ComputeCenterPoint.SpherePos3D.Elevation;
                        }
                        else
                        {
                            ASVector3 pos = position.ComputeCenterPoint.Pos3D.Vector3D;
                            x += pos.X;
                            y += pos.Y;
                            z += pos.Z;
                        }
                        ++count;
                    }
                    else if (isSpherical.HasValue)
                    {
                        // throw exception stating trying to create mixed shape
                        throw new ASGeometryException();
                    }
                    else
                    {
                        // The first member sets the running sums directly and starts the count at
                        // 1.
                        isSpherical = position.ComputeCenterPoint.IsSpherical;
                        if (isSpherical.Value)
                        {
                            x = position.ComputeCenterPoint.SpherePos3D.Latitude;
                            y = position.ComputeCenterPoint.SpherePos3D.Longitude;
                            z = position.ComputeCenterPoint.SpherePos3D.Elevation;
                        }
                        else
                        {
                            ASVector3 pos = position.ComputeCenterPoint.Pos3D.Vector3D;
                            x = pos.X;
                            y = pos.Y;
                            z = pos.Z;
                        }
                        count = 1;
                    }
                }

                // Reached with no kind set only when the set is empty. An empty set has no mean,
                // so it throws.
                if (!isSpherical.HasValue || count == 0)
                {
                    throw new ASGeometryException();
                }

                if (isSpherical.Value)
                    return new ASPoint(new ASSphereCoord3D<double, double>(x / count, y / count, z / count));
                else
                    return new ASPoint(x / count, y / count, z / count);
            }
        }

        /// <summary>
        /// Hands this set to ASConvexHullAlgorithm as its point set and returns null when Compute
        /// reports failure, so callers must check for null.
        /// </summary>
        public virtual ASPolygon ComputeConvexHull
        {
            get
            {
                Algorithms.ASConvexHullAlgorithm convexHullAlgorithm = new Algorithms.ASConvexHullAlgorithm();
                convexHullAlgorithm.PointSet = this;
                if (!convexHullAlgorithm.Compute())
                    return null;

                return convexHullAlgorithm.ConvexHullPolygon;
            }
        }

        /// <summary>
        /// Largest 2D distance from the mean centre to any member centre. Example: planar members
        /// (0,0) and (4,0) have centre (2,0), so the radius is 2. It throws wherever
        /// ComputeCenterPoint does.
        /// </summary>
        public override double ComputeRadius
        {
            get
            {
                ASPoint centerPoint = ComputeCenterPoint;
                double result = 0.0;
                foreach (ASPosition position in m_Tiles)
                {
                    result = Math.Max(centerPoint.Calculate2DDistance(position.ComputeCenterPoint), result);
                }

                return result;
            }
        }

        #region Overloaded Functions

        /// <summary>
        /// Finds the smallest position by Pos3D, comparing X first, then Y, then Z. Example:
        /// (1,5,0) and (1,3,0) share X, so the smaller Y picks (1,3,0). On a full tie the first
        /// member found is kept, and an empty set returns null.
        /// </summary>
        protected ASPosition getLeftmostPoint()
        {
            ASPosition lmPosition = null;
            double lmCoordX = 0.0;
            double lmCoordY = 0.0;
            double lmCoordZ = 0.0;
            foreach (ASPosition position in m_Tiles)
            {
                ASCoord3D<double> posCoord = position.Pos3D;
                // The null check lets the first member through before any comparison, because the
                // starting zeros are not real coordinates.
                if (lmPosition == null || (lmCoordX > posCoord.X ||
                    lmCoordX == posCoord.X && lmCoordY > posCoord.Y ||
                    lmCoordX == posCoord.X && lmCoordY == posCoord.Y && lmCoordZ > posCoord.Z))
                {
                    lmPosition = position;
                    lmCoordX = posCoord.X;
                    lmCoordY = posCoord.Y;
                    lmCoordZ = posCoord.Z;
                }
            }

            return lmPosition;
        }

        /// <summary>
        /// Writes each member's point text in its own parentheses, separated by single spaces. Two
        /// members whose texts are a and b give MULTIPOINT ((a) (b)).
        /// </summary>
        public override string ToWKTString()
        {
            string tmp = "";

            foreach (ASPosition position in this)
            {
                var pt2d = position as ASPosition2D;
                string ptStr = "";
                // Only ASPosition2D and ASPosition3D expose Position. Any other member, such as a
                // nested set, contributes no text.
                if (pt2d != null)
                {
                    ptStr = String.Format("({0})", pt2d.Position.ToWKTString());
                }
                else if (position is ASPosition3D)
                {
                    ptStr = String.Format("({0})", (position as ASPosition3D).Position.ToWKTString());
                }

                if (String.IsNullOrEmpty(tmp))
                    tmp = ptStr;
                else
                    tmp = tmp + " " + ptStr;
            }

            return String.Format("MULTIPOINT ({0})", tmp);
        }

        #endregion

        #region Internal Implementations

        /// <summary>
        /// The non-generic enumerator uses the same tile enumeration as the generic one, so both
        /// list the members in the same order.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_Tiles.GetEnumerator();
        }

        #endregion
    }
}
