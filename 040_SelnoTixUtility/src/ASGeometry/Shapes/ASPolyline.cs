/*
 * Represents an open chain of ASPoint vertices and works out geometry from each pair of
 * consecutive vertices. It can also be built from a SQL Server LineString, whether geography or
 * geometry. Length, intersection, distance and intermediate-point queries all walk the vertex list
 * and build a temporary ASSegment for each consecutive pair. Pairs whose two points compare equal
 * under != are skipped, so repeated vertices add no zero-length segment. The centre point and
 * radius are cached in two fields, and a radius of -1 means it has not been computed yet. Every
 * mutator that goes through this class clears both caches. Most members call verifyVertices first,
 * so a null list fails early.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Linq;
using System.Xml.Serialization;
using Microsoft.SqlServer.Types;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Utility.ASGeometry.Shapes
{
    /// <summary>
    /// An ordered list of points treated as connected segments between consecutive points. The
    /// centre and radius are cached and are reset by AddPoint and by the point setters.
    /// </summary>
    [Serializable]
    public class ASPolyline : ASCurveShape, System.Collections.Generic.IEnumerable<ASPoint>  
    {
        /// <summary>
        /// Backing list of vertices in order. Both constructors set it, but the PointSet setter can
        /// replace it with null, which verifyVertices then rejects.
        /// </summary>
        private List<ASPoint> m_PointSet = null;

        public ASPolyline()
        {
            m_PointSet = new List<ASPoint>();
        }

        public ASPolyline(IEnumerable<ASPoint> pointSet)
        {
            // The List constructor copies the incoming sequence, so later changes to the caller's
            // collection do not reach this polyline.
            m_PointSet = new List<ASPoint>(pointSet);
        }

        /// <summary>
        /// Returns an empty array for anything that is not a LineString, and a segment for a
        /// two-point LineString. Any other LineString becomes one polyline. The result is a
        /// sequence so callers can handle all three outcomes the same way.
        /// </summary>
        public static IEnumerable<ASShape> FromGeography(SqlGeography geography)  
        {
            if ((string)geography.STGeometryType() != "LineString")
            {
                return new ASShape[0];  
            }

            if (geography.STNumPoints() == 2)
            {
                return ASSegment.FromGeography(geography);
            }

            var pointSet = new List<ASPoint>();
            var numPoints = (int) geography.STNumPoints();
            var includeZ = geography.HasZ;
            // STPointN is 1-based, so the loop runs from 1 to STNumPoints inclusive.
            for (int n = 1; n <= numPoints; n++)
            {
                var point = geography.STPointN(n);
                ISphericalCoordinate newCoordinate;
                // HasZ is read once for the whole shape, and every vertex gets a 3D spherical
                // coordinate (latitude, longitude, Z) or a 2D one.
                if (includeZ)
                {
                    newCoordinate = new ASSphereCoord3D<double,double>((double) point.Lat, (double) point.Long, (double) point.Z);
                }
                else
                {
                    newCoordinate = new ASSphereCoord2D<double>((double) point.Lat, (double) point.Long);
                }
                pointSet.Add(new ASPoint(newCoordinate));
            }
            return new ASShape[] {new ASPolyline(pointSet)};
        }

        /// <summary>
        /// Planar counterpart of FromGeography: it has the same LineString filter and two-point
        /// shortcut, but builds Cartesian coordinates from STX and STY.
        /// </summary>
        public static IEnumerable<ASShape> FromGeometry(SqlGeometry geometry)
        {
            if ((string)geometry.STGeometryType() != "LineString")
            {
                return new ASShape[0];
            }

            if (geometry.STNumPoints() == 2)
            {
                return ASSegment.FromGeometry(geometry);
            }

            var pointSet = new List<ASPoint>();
            var numPoints = (int)geometry.STNumPoints();
            var includeZ = geometry.HasZ;
            for (int n = 1; n <= numPoints; n++)
            {
                var point = geometry.STPointN(n);
                ICoordinate newCoordinate;
                if (includeZ)
                {
                    newCoordinate = new ASCoord3D<double>((double)point.STX, (double)point.STY, (double)point.Z);
                }
                else
                {
                    newCoordinate = new ASCoord2D<double>((double)point.STX, (double)point.STY);
                }
                pointSet.Add(new ASPoint(newCoordinate));
            }
            return new ASShape[] { new ASPolyline(pointSet) };
        }
        
        public override CurveShapeType CurveShape => CurveShapeType.Polyline;

        /// <summary>
        /// Reads or replaces the vertex at index 0. On an empty list the List indexer throws, both
        /// when getting and when setting.
        /// </summary>
        public virtual ASPoint FirstPoint
        {
            get
            {
                verifyVertices();
                return m_PointSet[0];
            }
            set
            {
                verifyVertices();
                m_PointSet[0] = value;
                m_CachedCenterPoint = null;
                m_CachedRadius = -1;
            }
        }
        /// <summary>
        /// Getter uses Last(), which throws InvalidOperationException on an empty list. The setter
        /// writes index Count-1, which throws ArgumentOutOfRangeException there.
        /// </summary>
        public virtual ASPoint LastPoint
        {
            get
            {
                verifyVertices();
                return m_PointSet.Last();
            }
            set
            {
                verifyVertices();
                m_PointSet[m_PointSet.Count - 1] = value;
                m_CachedCenterPoint = null;
                m_CachedRadius = -1;
            }
        }

        public virtual List<ASPoint> PointSet
        {
            get
            {
                verifyVertices();
                // This returns the internal list, not a copy. Edits made through it do not reset
                // the cached centre and radius.
                return m_PointSet;
            }
            // No null check here; a null list is only detected by the next member that calls
            // verifyVertices.
            set
            {
                m_PointSet = value;
                m_CachedCenterPoint = null;
                m_CachedRadius = -1;
            }
        }

        /// <summary>
        /// Returns the number of points in the poly-line.
        /// </summary>
        public long Count
        {
            get
            {
                verifyVertices();
                return m_PointSet.Count;
            }
        }


        /// <summary>
        /// Appends the point, clears both caches and returns the new vertex count. For example,
        /// adding to a three-point polyline returns 4.
        /// </summary>
        public virtual long AddPoint(ASPoint newPoint)
        {
            verifyVertices();
            m_PointSet.Add(newPoint);
            m_CachedCenterPoint = null;
            m_CachedRadius = -1;
            return m_PointSet.Count;
        }

        /// <summary>
        /// Starts previousPoint at the first vertex, so the first loop pass compares that vertex
        /// with itself and adds nothing. Points A, B, B, C give segments A-B and B-C. An empty list
        /// throws through FirstPoint.
        /// </summary>
        public virtual List<ASSegment> GetLines()
        {
            verifyVertices();
            var lineSet = new List<ASSegment>();
            var previousPoint = FirstPoint;
            foreach (var point in m_PointSet)
            {
                if (previousPoint != point)
                {
                    lineSet.Add(new ASSegment(previousPoint, point));
                }
                previousPoint = point;
            }
            return lineSet;
        }

        /// <summary>
        /// Create a new ASLine representing the line defined by the points at idx and idx+1
        /// </summary>
        /// <param name="idx"></param>
        /// <returns></returns>
        public virtual ASSegment GetLineAt(int idx)
        {
            verifyVertices();
            // Valid indices run from 0 to Count-2. With four points, idx 3 would need a fifth
            // point and is rejected here. A negative idx passes this check and is rejected by the
            // List indexer instead.
            if (idx > m_PointSet.Count - 2)
            {
                throw new ArgumentOutOfRangeException();
            }
            return new ASSegment(m_PointSet[idx], m_PointSet[idx + 1]);
        }

        /// <summary>
        /// Sums CalculateDistance over consecutive distinct pairs. A single point gives 0; an empty
        /// list makes First() throw.
        /// </summary>
        public override double Length
        {
            get
            {
                verifyVertices();
                var total = 0.0d;
                var previousPoint = m_PointSet.First();
                foreach (var point in m_PointSet)
                { 
                    if (previousPoint != point)
                    {
                        total += previousPoint.CalculateDistance(point);
                    }
                    previousPoint = point;
                }
                return total;
            }
        }

        /// <summary>
        /// Returns a 2D bounding box
        /// </summary>
        public override ASBoundingBox ComputeBoundingBox
        {
            // Grows an empty box to enclose each vertex coordinate in turn.
            get
            {
                verifyVertices();
                var bBox = new ASBoundingBox();

                foreach (var vertex in m_PointSet)
                {
                    bBox.IncludePoint(vertex.Coordinate);
                }
                return bBox;
            }
        }

        /// <summary>
        /// Centre cache; null means not yet computed.
        /// </summary>
        ASPoint m_CachedCenterPoint = null;

        /// <summary>
        /// The cached value is returned without checking the list, so it stays correct only while
        /// every change goes through AddPoint or the setters.
        /// </summary>
        public override ASPoint ComputeCenterPoint 
        {
            get
            {
                if (m_CachedCenterPoint != null)
                {
                    return m_CachedCenterPoint;
                }

                verifyVertices();

                //This functions like boundingbox
                //This needs the cartesian points
                //We find the average of the x, y and z values.
                ASVector3? vectorSum = null;
                // Averages the Cartesian positions of the vertices: (0,0,0), (2,0,0) and (4,6,0)
                // give (2,2,0). The result is always an ASCoord3D point, even for spherical input.
                // With no vertices vectorSum stays null, and .Value throws.
                foreach (var vertex in m_PointSet)
                {
                    if (!vectorSum.HasValue)
                    {
                        vectorSum = vertex.Pos3D.Vector3D;
                    }
                    else
                    {
                        vectorSum = vectorSum + vertex.Pos3D.Vector3D;
                    }
                }
                vectorSum = vectorSum/m_PointSet.Count;
                m_CachedCenterPoint = new ASPoint(new ASCoord3D<double>(vectorSum.Value.X, vectorSum.Value.Y, vectorSum.Value.Z));
                return m_CachedCenterPoint;
            }
        }

        /// <summary>
        /// Reuses the cached radius when there is one. Otherwise it computes the maximum 2D
        /// distance into the ref parameter only and leaves m_CachedRadius at -1, so only
        /// ComputeRadius fills that cache.
        /// </summary>
        public ASPoint ComputeCenterPointAndRadius(ref double radius)
        {
            var centerPoint = ComputeCenterPoint;

            //Find the largest radius
            if (m_CachedRadius < 0)
            {
                radius = 0;
                foreach (var vertex in m_PointSet)
                {
                    radius = Math.Max(centerPoint.Calculate2DDistance(vertex), radius);
                }
            }
            else
            {
                radius = m_CachedRadius;
            }

            return centerPoint;
        }

        /// <summary>
        /// Radius cache; any negative value means not yet computed, because a real radius is never
        /// below 0.
        /// </summary>
        double m_CachedRadius = (double)-1;

        /// <summary>
        /// The radius is the largest 2D distance from the averaged centre to any vertex. If the
        /// vertex distances are 3, 5 and 4, the result is 5 and is kept for later calls.
        /// </summary>
        public override double ComputeRadius
        {
            get
            {
                if (m_CachedRadius < 0)
                {
                    var cp = ComputeCenterPoint;
                    //Find the largest radius
                    {
                        m_CachedRadius = 0;
                        foreach (var vertex in m_PointSet)
                        {
                            m_CachedRadius = Math.Max(cp.Calculate2DDistance(vertex), m_CachedRadius);
                        }
                    }
                }
                return m_CachedRadius;
            }
        }
        /// <summary>
        /// Checks centre and radius first as a cheap rejection, then tests each segment exactly.
        /// </summary>
        public override bool Intersects(ASPosition point, double tolerance = double.Epsilon)
        {
            verifyVertices();

            //try center and radius tolerance check
            {
                var radius = (double)0;
                var centerPoint = ComputeCenterPointAndRadius(ref radius);
                // The rejection only applies when the radius exceeds the tolerance. If all
                // vertices coincide the radius is 0, so it is skipped, and the loop below finds no
                // distinct pair and returns false.
                if (radius > tolerance)
                {
                    // The point can be rejected only if its centre lies beyond radius plus
                    // tolerance, because every vertex lies within radius of the centre.
                    if (centerPoint.Calculate2DDistance(new ASPoint(point.ComputeCenterPoint)) > (radius + tolerance))
                    {
                        return false;
                    }
                }
            }

            var startPoint = FirstPoint;
            foreach (var vertex in m_PointSet)
            {
                if (startPoint != vertex)
                {
                    var line = new ASSegment(startPoint, vertex);
                    if (line.Intersects(point, tolerance))
                    {
                        return true;
                    }
                }
                startPoint = vertex;
            }
            return false;
        }

        /// <summary>
        /// Returns true at the first segment that intersects other, so later segments are not
        /// tested.
        /// </summary>
        public override bool Intersects(ASSegment other, double tolerance = double.Epsilon)
        {
            verifyVertices();
            var startPoint = FirstPoint;
            foreach (var vertex in m_PointSet)
            {
                if (startPoint != vertex)
                {
                    var thisLine = new ASSegment(startPoint, vertex);
                    if (thisLine.Intersects(other, tolerance))
                    {
                        return true;
                    }
                }
                startPoint = vertex;
            }
            return false;
        }

        /// <summary>
        /// As above, but intersectionPoint holds whatever the first intersecting segment wrote into
        /// it. If none intersects, it holds whatever the segment calls left there.
        /// </summary>
        public override bool Intersects(ASSegment other, ref ASPoint intersectionPoint, double tolerance = double.Epsilon)
        {
            verifyVertices();
            var startPoint = FirstPoint;
            foreach (var vertex in m_PointSet)
            {
                if (startPoint != vertex)
                {
                    var thisLine = new ASSegment(startPoint, vertex);
                    if (thisLine.Intersects(other, ref intersectionPoint, tolerance))
                    {
                        return true;
                    }
                }
                startPoint = vertex;
            }
            return false;
        }

        /// <summary>
        /// Unlike the Intersects overloads, this visits every segment so that each one's points are
        /// added to intersectionPoints.
        /// </summary>
        public override bool CalculateIntersectionPoints(ASCurveShape other, ref List<ASPoint> intersectionPoints, double tolerance = double.Epsilon)
        {
            verifyVertices();
            var startPoint = FirstPoint;
            var intersects = false;
            foreach (var vertex in m_PointSet)
            {
                if (startPoint != vertex)
                {
                    var thisLine = new ASSegment(startPoint, vertex);
                    // The call comes before || so it always runs; with the operands swapped, it
                    // would be skipped once intersects became true.
                    intersects = other.CalculateIntersectionPoints(thisLine, ref intersectionPoints, tolerance) || intersects;
                }
                startPoint = vertex;
            }
            return intersects;
        }

        /// <summary>
        /// Takes the minimum distance over all segments. If no distinct consecutive pair exists,
        /// for example with a single vertex, the result stays double.MaxValue.
        /// </summary>
        public override double ComputeDistance(ASShape other, bool b3DDistance = true)
        {
            //First we structure this into individual segments and calculate the minimum of those.

            var minDistance = double.MaxValue;

            var startPoint = FirstPoint;
            foreach (var vertex in m_PointSet)
            {
                if (startPoint != vertex)
                {
                    var thisLine = new ASSegment(startPoint, vertex);
                    minDistance = Math.Min(minDistance, thisLine.ComputeDistance(other,b3DDistance));
                }
                startPoint = vertex;
            }
            return minDistance;
        }

        #region ASCurveShape Overrides

        /// <summary>
        /// Proportions at or below 0 return the first vertex, and at or above 1 the last. In
        /// between, the method walks the cumulative length until it passes the target distance.
        /// </summary>
        public override ASPoint CalculateIntermediatePoint(double proportion)
        {
            if (proportion <= (double) 0)
            {
                return FirstPoint;
            }

            if (proportion >= (double) 1)
            {
                return LastPoint;
            }

            var totalDistance = Length;
            var targetDistance = totalDistance * proportion;
            var currentDistance = (double)0;
            ASPoint lastPoint = null;
            foreach (var point in PointSet)
            {
                if (lastPoint != null)
                {
                    var previousDistance = currentDistance;
                    currentDistance += lastPoint.CalculateDistance(point);

                    //This comparison might not work correctly with floating point arithmetic
                    if (Math.Abs(currentDistance - targetDistance) < double.Epsilon)
                    {
                        return point;
                    }
                    // if the current distance has exceeded the target distance
                    if (currentDistance > targetDistance)
                    {
                        var segment = new ASSegment(lastPoint, point);
                        var proportionPrior = previousDistance / totalDistance;
                        var proportionAfter = currentDistance / totalDistance;
                        // Rescales the overall proportion to the current segment. With segments of
                        // length 3 and 7 and proportion 0.5, the target is 5. The first segment
                        // ends at 3, below 5; the second ends at 10. seg2Proportion is
                        // (0.5-0.3)/(1.0-0.3), about 0.286, which is 2 units along the 7-unit
                        // segment.
                        var seg2Proportion = (proportion - proportionPrior) / (proportionAfter - proportionPrior);
                        return segment.CalculateIntermediatePoint(seg2Proportion);
                    }
                }
                lastPoint = point;
            }

            // Reached only when rounding keeps currentDistance from passing the target, so the
            // last vertex is used.
            return LastPoint;
        }

        /// <summary>
        /// Seeds the answer with the first vertex and its distance. Each segment's closest point
        /// then replaces it when nearer. A single vertex yields itself; an empty list yields null
        /// with distance double.MaxValue.
        /// </summary>
        public override ASPoint CalculateClosestIntermediatePoint(ASPoint target, out double distance)
        {
            distance = double.MaxValue;
            ASPoint closestPoint = null;
            ASPoint lastPoint = null;
            foreach (var point in PointSet)
            {
                if (lastPoint != null)
                {
                    var segment = new ASSegment(lastPoint, point);
                    var closestDistance = (double)0;
                    var activePoint = segment.CalculateClosestIntermediatePoint(target, out closestDistance);
                    if (closestDistance < distance)
                    {
                        distance = closestDistance;
                        closestPoint = activePoint;
                        // A distance of effectively zero cannot be beaten, so the search stops
                        // early.
                        if (Math.Abs(distance) < double.Epsilon)
                        {
                            return closestPoint;
                        }
                    }
                }
                else
                {
                    closestPoint = point;
                    distance = point.CalculateDistance(target);
                }
                lastPoint = point;
            }

            return closestPoint;
        }

        #endregion ASCurveShape Overides

        /// <summary>
        /// Checks only for a null list, never for an empty one. It either throws or returns true,
        /// so callers use it for the exception, not the result.
        /// </summary>
        protected virtual bool verifyVertices()
        {
            //Basic sanity checks

            if (m_PointSet == null)
            {
                throw new System.NullReferenceException();
            }

            return true;
        }

        #region IEnumerable<ASPoint> Members  --- So we can iterate over the points

        /// <summary>
        /// Enumerates the internal list directly. Adding a point during a foreach over the polyline
        /// makes List's enumerator throw.
        /// </summary>
        public System.Collections.Generic.IEnumerator<ASPoint> GetEnumerator()
        {
            return m_PointSet.GetEnumerator();
        }

        #endregion
        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_PointSet.GetEnumerator();
        }

        #endregion

        #region ASShape Overrides

        /// <summary>
        /// Joins each vertex's POINT text, with its prefix and parentheses removed, into one
        /// comma-separated LINESTRING. Two points give LINESTRING (1 2, 3 4).
        /// </summary>
        public override string ToWKTString()
        {
            if (m_PointSet == null || m_PointSet.Count < 1)
            {
                throw new ArgumentOutOfRangeException(@"No polygon data exists");
            }
            var resultString = "";
            foreach (var point in m_PointSet)
            {
                if (String.IsNullOrEmpty(resultString))
                {
                    resultString = RemovePointPrefix(point.ToWKTString());
                }
                else
                {
                    resultString += ", " + RemovePointPrefix(point.ToWKTString());
                }
            }
            return string.Format(@"LINESTRING ({0})", resultString);
        }
        #endregion

        /// <summary>
        /// Upper-cases and trims the text, removes the POINT keyword, then drops the first and last
        /// characters, which are the parentheses. "point (1 2)" becomes "1 2". Text without the
        /// POINT prefix yields an empty string.
        /// </summary>
        private string RemovePointPrefix(string pointWktString)
        {
            string result = string.Empty;
            if (string.IsNullOrEmpty(pointWktString)) return result;

            pointWktString = pointWktString.ToUpperInvariant().Trim();
            if (pointWktString.StartsWith("POINT"))
            {
                result = pointWktString.Remove(0, "POINT".Length).Trim();
                result = result.Remove(0, 1);
                result = result.Remove(result.Length - 1);
            }
            return result;
        }

        /// <summary>
        /// True as soon as any vertex is spherical; an empty list gives false.
        /// </summary>
        public override bool IsBoundarySpherical()
        {
            return m_PointSet.Any(s => s.IsSpherical);
        }
    }
}
