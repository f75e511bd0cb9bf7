namespace SelnoTix.Utility.ASGeometry
{
    namespace Shapes
    {
        // This class represents a Segment; a curve with two ends that are not necessarily connected
        // to anything else. It is based on 2D or 3D Points (ASPoint).

        using System;
        using System.Linq;
        using System.Collections.Generic;              // IEnumerable
        using System.Data.SqlTypes;
        using Microsoft.SqlServer.Types;
        using SelnoTix.Utility.ASErrorHandling;
        using SelnoTix.Utility.ASGeometry.Primitives;
        using SelnoTix.Utility.ASGeometry.Primitives.Angles;
        using SelnoTix.Utility.ASGeometry.Coordinates; // Various Coordinate types

        /// <summary>
        /// Serializable so segments can be marshalled; both end points are fields and are
        /// serialized with the segment.
        /// </summary>
        [Serializable]  // Needed for marshalling.
        public class ASSegment : ASCurveShape
        {
            public ASSegment()
            {

            }

            /// <summary>
            /// Constructor with initialisation of source and target points.
            /// </summary>
            /// <param name="sourcePoint">Segment source point.</param>
            /// <param name="targetPoint">Segment target point.</param>
            public ASSegment(ASPoint sourcePoint, ASPoint targetPoint)
            {
                // The two points must be compatible
                if (sourcePoint.IsSpherical != targetPoint.IsSpherical)
                {
                    throw new ArgumentException("Non-compatible coordinates passed as arguments to segment constructor.");
                }

                // The passed points are stored as they are, so later changes made through either
                // ASPoint are seen by this segment too.
                m_SourcePoint = sourcePoint;
                m_TargetPoint = targetPoint;
            }

            /// <summary>
            /// Constructor with initialisation from source and target coordinates.
            /// </summary>
            public ASSegment(ICoordinate sourcePoint, ICoordinate targetPoint)
            {
                // The two points must be compatible
                if (sourcePoint.IsSpherical != targetPoint.IsSpherical)
                {
                    throw new ArgumentException("Non-compatible coordinates passed as arguments to segment constructor.");
                }

                // Each coordinate is wrapped in a new ASPoint, so the segment holds its own points
                // rather than the caller's.
                m_SourcePoint = new ASPoint(sourcePoint);
                m_TargetPoint = new ASPoint(targetPoint);
            }

            /// <summary>
            /// Returns one segment for a two-point LINESTRING, hands longer line strings to
            /// ASPolyline, and returns an empty sequence for every other geometry type. A line
            /// string with fewer than two points throws.
            /// </summary>
            public static IEnumerable<ASShape> FromGeography(SqlGeography geography)
            {
                // The cast to string turns the SqlString type name into a plain string so it can
                // be compared by value.
                if ((string)geography.STGeometryType() == "LineString")
                {
                    if (geography.STNumPoints() < 2)
                    {
                        throw new Exception("Illegal geography specified.");
                    }

                    if (geography.STNumPoints() > 2)
                    {
                        return ASPolyline.FromGeography(geography);
                    }

                    // Get the two points.
                    SqlGeography sp = geography.STStartPoint();
                    SqlGeography ep = geography.STEndPoint();

                    ASSegment segment;
                    // The elevation is taken from Z only when the whole geography carries Z;
                    // otherwise reading sp.Z.Value would throw on a null SqlDouble.
                    if (geography.HasZ)
                    {
                        // Latitude comes before longitude here, matching the order used by the
                        // ASSphereCoord constructors.
                        segment = new ASSegment(new ASSphereCoord3D<double, double>(sp.Lat.Value, sp.Long.Value, sp.Z.Value),
                                   new ASSphereCoord3D<double, double>(ep.Lat.Value, ep.Long.Value, ep.Z.Value));
                    }
                    else
                    {
                        segment = new ASSegment(new ASSphereCoord2D<double>(sp.Lat.Value, sp.Long.Value),
                                   new ASSphereCoord2D<double>(ep.Lat.Value, ep.Long.Value));
                    }

                    return new ASShape[] { segment };
                }

                return new ASShape[] { };
            }

            /// <summary>
            /// Planar counterpart of FromGeography: X and Y map straight to Cartesian coordinates,
            /// and the same rules apply for point count and other geometry types.
            /// </summary>
            public static IEnumerable<ASShape> FromGeometry(SqlGeometry geometry)
            {
                if ((string)geometry.STGeometryType() == "LineString")
                {
                    if (geometry.STNumPoints() < 2)
                    {
                        throw new Exception("Illegal geography specified.");
                    }

                    if (geometry.STNumPoints() > 2)
                    {
                        return ASPolyline.FromGeometry(geometry);
                    }

                    // Get the two points.
                    SqlGeometry sp = geometry.STStartPoint();
                    SqlGeometry ep = geometry.STEndPoint();

                    ASSegment segment;
                    if (geometry.HasZ)
                    {
                        segment = new ASSegment(new ASCoord3D<double>(sp.STX.Value, sp.STY.Value, sp.Z.Value),
                                       new ASCoord3D<double>(ep.STX.Value, ep.STY.Value, ep.Z.Value));
                    }
                    else
                    {
                        segment = new ASSegment(new ASCoord2D<double>(sp.STX.Value, sp.STY.Value),
                                   new ASCoord2D<double>(ep.STX.Value, ep.STY.Value));
                    }

                    return new ASShape[] { segment };
                }

                return new ASShape[] { };
            }

            // CurveShape interface
            // Segments are curves with just two points. 
            public override CurveShapeType CurveShape { get { return CurveShapeType.Segment; } }

            /// <summary>
            /// Setting this does not check that the new point has the same kind (spherical or
            /// planar) as the other end.
            /// </summary>
            public ASPoint SourcePoint
            {
                get { return m_SourcePoint; }
                set { m_SourcePoint = value; }
            }

            public ASPoint TargetPoint
            {
                get { return m_TargetPoint; }
                set { m_TargetPoint = value; }
            }

            /// <summary>
            ///Calculate the length of the segment in meters.
            /// </summary>
            public override double Length
            {
                // Units follow ASPoint.CalculateDistance, so they depend on whether the end points
                // are spherical or planar.
                get { return (m_SourcePoint.CalculateDistance(m_TargetPoint)); }
            }

            // Returns the angle between horisontal and the line 
            // segment starting at SourcePoint and ending at TargetPoint.
            public IAngle Angle
            {
                get { return (m_SourcePoint.CalculateAngle(m_TargetPoint)); }
            }

            /// <summary>
            /// Computes the bounding box of the Sgment.
            /// </summary>
            public override ASBoundingBox ComputeBoundingBox
            {
                // The box uses only the 2D positions, so elevation never widens it.
                get { return new ASBoundingBox(m_SourcePoint.Pos2D, m_TargetPoint.Pos2D); }
            }

            /// <summary>
            /// Returns the center point of the segment
            /// </summary>
            public override ASPoint ComputeCenterPoint
            {
                get { return this.m_SourcePoint.CalculateMidPoint(this.m_TargetPoint); }
            }

            /// <summary>
            ///  Calculates great circle intermediate points based on the input parameter
            ///  number of segments.
            /// </summary>
            /// <param name="gcNumSegments">The number of segments to divide the great circle into. A minimum of two is enforced</param>
            /// <returns>An IEnumerable with ISphericalCoordinate instances.</returns>
            public virtual IEnumerable<ISphericalCoordinate> CalculateGCIntermediatePoints(int gcNumSegments)
            {
                // We cock around with the source and target points. Better to use copies here rather than the 
                // original coordinates. Also correctly casts between 2D and 3D.
                if (this.m_SourcePoint == null || this.m_TargetPoint == null)
                {
                    throw new ASGeometryException(
                        new ArgumentNullException(),
                        "Uninitialised segment used for GC intermediate point calculation",
                        SeverityLevel.Unrecoverable
                        );
                }

                List<ISphericalCoordinate> gcPoints = new List<ISphericalCoordinate>();
                gcPoints.Add(this.m_SourcePoint.SpherePos3D);

                if (gcNumSegments <= 1)
                {
                    gcNumSegments = 2; // We always want the mid point.
                }

                // Ensure we have 3D points
                ASSphereCoord3D<double, double> pos1 = new ASSphereCoord3D<double, double>(
                    this.m_SourcePoint.SpherePos3D.Latitude,
                    this.m_SourcePoint.SpherePos3D.Longitude,
                    this.m_SourcePoint.SpherePos3D.Elevation
                    );

                ASSphereCoord3D<double, double> pos2 = new ASSphereCoord3D<double, double>(
                    this.m_TargetPoint.SpherePos3D.Latitude,
                    this.m_TargetPoint.SpherePos3D.Longitude,
                    this.m_TargetPoint.SpherePos3D.Elevation
                    );

                // Starting at 1 and stopping before gcNumSegments keeps the fractions strictly
                // between 0 and 1, so neither end point is added again.
                for (int i = 1; i < gcNumSegments; ++i)
                {
                    // The parameter must have a value in the range [0, 1], to indicate
                    // the position along the segment on which we want an intermediate point. 
                    ASSphereCoord3D<double, int> pos = pos1.CalculateGCIntermediatePoint(pos2, ((double)i) / gcNumSegments);
                    // Points the calculation could not produce (null) are skipped, so the list may
                    // hold fewer than gcNumSegments entries.
                    if (pos != null)
                    {
                        gcPoints.Add(pos);
                    }
                }

                return gcPoints;
            }

            /// <summary>
            /// A position counts as on the segment when it matches an end point within tolerance on
            /// every axis, or when it is collinear with the segment and lies between its ends. The
            /// 2D branch is taken only when the runtime type is exactly ASPosition2D; any other
            /// type uses the 3D branch.
            /// </summary>
            public override bool Intersects(ASPosition pos, double tolerance = double.Epsilon)
            {
                // If the passed point is the same as either our source point or our target .
                // point it is considered to be lying on us.
                if (pos.GetType() == typeof(ASPosition2D))
                {
                    // With the default tolerance of double.Epsilon, this test passes only when the
                    // coordinates are exactly equal.
                    if (Math.Abs(pos.Pos2D.X - this.SourcePoint.Pos2D.X) < tolerance &&
                        Math.Abs(pos.Pos2D.Y - this.SourcePoint.Pos2D.Y) < tolerance)
                    {
                        return true;
                    }

                    if (Math.Abs(pos.Pos2D.X - this.TargetPoint.Pos2D.X) < tolerance &&
                        Math.Abs(pos.Pos2D.Y - this.TargetPoint.Pos2D.Y) < tolerance)
                    {
                        return true;
                    }

                    // Ok, create vectors from the end points of the segment to the candidate point.
                    // If the vector triple product is close to zero, the candidate point lies on the
                    // line passing through the source and target points, but it may still be outside
                    // of the segment. Determing if the point is within the segment proper can be done
                    // by another vector operation, or by calculating the distance between the two points.

                    ASVector3 v1 = new ASVector3(this.TargetPoint.Pos2D.X - this.SourcePoint.Pos2D.X,
                                                this.TargetPoint.Pos2D.Y - this.SourcePoint.Pos2D.Y,
                                                0.0);

                    ASVector3 v2 = new ASVector3(pos.Pos2D.X - this.SourcePoint.Pos2D.X,
                                                  pos.Pos2D.Y - this.SourcePoint.Pos2D.Y,
                                                  0.0);

                    // Take the cross product between the two vectors.
                    double v1v2Len = v1.CrossProduct(v2).Length;

                    if (v1v2Len < tolerance)
                    {
                        // The source, target and candidate points seem to be collinear. In order to verify
                        // that the candidate point is lying within the boundaries of our segment, we calculate
                        // the distance between the source point and the candidate point, and the distance
                        // between the target point and the candidate point. If they are both shorter, then we conclude
                        // that the candidate point must indeed lie within the residency of the segment.
                        double segmentLength = this.Length;

                        ASPoint midPoint = pos.ComputeCenterPoint;

                        // Collinear points count as inside only when they lie no further than the
                        // segment length from both ends. For example, on a segment of length 10, a
                        // point at distance 12 from the source fails the first test.
                        return (this.SourcePoint.Calculate2DDistance(midPoint) <= segmentLength) &&
                            this.TargetPoint.Calculate2DDistance(midPoint) <= segmentLength;
                    }
                }
                else
                {
                    if (Math.Abs(pos.Pos3D.X - this.SourcePoint.Pos3D.X) < tolerance &&
                        Math.Abs(pos.Pos3D.Y - this.SourcePoint.Pos3D.Y) < tolerance &&
                        Math.Abs(pos.Pos3D.Z - this.SourcePoint.Pos3D.Z) < tolerance)
                    {
                        return true;
                    }

                    if (Math.Abs(pos.Pos3D.X - this.TargetPoint.Pos3D.X) < tolerance &&
                        Math.Abs(pos.Pos3D.Y - this.TargetPoint.Pos3D.Y) < tolerance &&
                        Math.Abs(pos.Pos3D.Z - this.TargetPoint.Pos3D.Z) < tolerance)
                    {
                        return true;
                    }

                    // Ok, create vectors from the end points of the segment to the candidate point.
                    // If the vector triple product is close to zero, the candidate point lies on the
                    // line passing through the source and target points, but it may still be outside
                    // of the segment. Determing if the point is within the segment proper can be done
                    // by another vector operation, or by calculating the distance between the two points.

                    ASVector3 v1 = new ASVector3(this.TargetPoint.Pos3D.X - this.SourcePoint.Pos3D.X,
                                                this.TargetPoint.Pos3D.Y - this.SourcePoint.Pos3D.Y,
                                                this.TargetPoint.Pos3D.Z - this.SourcePoint.Pos3D.Z);

                    ASVector3 v2 = new ASVector3(pos.Pos3D.X - this.SourcePoint.Pos3D.X,
                                                  pos.Pos3D.Y - this.SourcePoint.Pos3D.Y,
                                                  pos.Pos3D.Z - this.SourcePoint.Pos3D.Z);

                    // Take the cross product between the two vectors.
                    double v1v2Len = v1.CrossProduct(v2).Length;

                    if (v1v2Len < tolerance)
                    {
                        // The source, target and candidate points seem to be collinear. In order to verify
                        // that the candidate point is lying within the boundaries of our segment, we calculate
                        // the distance between the source point and the candidate point, and the distance
                        // between the target point and the candidate point. If they are both shorter, then we conclude
                        // that the candidate point must indeed lie within the residency of the segment.
                        double segmentLength = this.Length;

                        ASPoint midPoint = pos.ComputeCenterPoint;

                        return (this.SourcePoint.CalculateDistance(midPoint) <= segmentLength) &&
                            this.TargetPoint.CalculateDistance(midPoint) <= segmentLength;
                    }
                }

                return false;
            }

            /// <summary>
            /// Determine if we intersect the other segment.
            /// </summary>
            /// <param name="other">Other segment to determine intersection with.</param>
            /// <param name="tolerance">Tolerance for when the two segments should be regarded as touching.</param>
            /// <returns></returns>
            public override bool Intersects(ASSegment other, double tolerance = Double.Epsilon)
            {
                // The segments cross properly when each one's end points fall on opposite sides of
                // the other. Only the sign of Z from the cross product is used, so this test is
                // effectively done in the X-Y plane.
                var A1 = this.counterClockWise(other.SourcePoint);
                var A2 = this.counterClockWise(other.TargetPoint);
                var B1 = other.counterClockWise(this.SourcePoint);
                var B2 = other.counterClockWise(this.TargetPoint);

                // When this test fails, touching or collinear cases are still caught below by
                // checking whether each end point lies on the other segment.
                if ((A1 != A2) && (B1 != B2))
                {
                    return (true);
                }

                // Get and check four ASPosition instances.
                ASPosition SourcePointPos = null;
                ASPosition TargetPointPos = null;
                ASPosition OtherSourcePointPos = null;
                ASPosition OtherTargetPointPos = null;

                // Whether each position is built as 2D or 3D depends only on this segment's
                // points; the other segment's points are converted the same way.
                if (this.SourcePoint.Is3DPoint)
                {
                    SourcePointPos = new ASPosition3D(this.SourcePoint);
                    OtherSourcePointPos = new ASPosition3D(other.SourcePoint);
                }
                else
                {
                    SourcePointPos = new ASPosition2D(this.SourcePoint);
                    OtherSourcePointPos = new ASPosition2D(other.SourcePoint);
                }

                if (this.TargetPoint.Is3DPoint)
                {
                    TargetPointPos = new ASPosition3D(this.TargetPoint);
                    OtherTargetPointPos = new ASPosition3D(other.TargetPoint);
                }
                else
                {
                    TargetPointPos = new ASPosition2D(this.TargetPoint);
                    OtherTargetPointPos = new ASPosition2D(other.TargetPoint);
                }

                if (this.Intersects(OtherSourcePointPos, tolerance) ||
                    this.Intersects(OtherTargetPointPos, tolerance) ||
                    other.Intersects(SourcePointPos, tolerance) ||
                    other.Intersects(TargetPointPos, tolerance))
                {
                    return (true);
                }

                return (false);
            }

            /// <summary>
            /// Determine if we intersect the other segment, and set an intersection point if we do.
            /// </summary>
            /// <param name="other">Other segment to determine intersection with.</param>
            /// <param name="intersectionPoint">ASPoint where the segments intersect.</param>
            /// <param name="tolerance">Tolerance for when the two segments should be regarded as touching.</param>
            /// <returns></returns>
            public override bool Intersects(ASSegment other, ref ASPoint intersectionPoint, double tolerance = Double.Epsilon)
            {
                // The spherical path is taken only when all four end points are spherical. The
                // intersection is then computed by SQL Server geography, and intersectionPoint is
                // set only if the result is non-empty.
                if (this.SourcePoint.IsSpherical &&
                    this.TargetPoint.IsSpherical &&
                    other.SourcePoint.IsSpherical &&
                    other.TargetPoint.IsSpherical)
                {
                    var intersection = this.GetGeography.STIntersection(other.GetGeography);
                    if (intersection != null && !intersection.STIsEmpty())
                    {
                        // The intersection's WKT is parsed as a point, so this relies on the
                        // result being a single point.
                        intersectionPoint = ASPoint.FromWKT(intersection.ToString());
                        return (true);
                    }
                }
                else
                {
                    // This is the parametric solution of source + s·s1 = otherSource + t·s2,
                    // computed in 2D only.
                    double s1_x, s1_y, s2_x, s2_y;
                    s1_x = this.m_TargetPoint.Pos2D.X - this.m_SourcePoint.Pos2D.X;
                    s1_y = this.m_TargetPoint.Pos2D.Y - this.m_SourcePoint.Pos2D.Y;
                    s2_x = other.m_TargetPoint.Pos2D.X - other.m_SourcePoint.Pos2D.X;
                    s2_y = other.m_TargetPoint.Pos2D.Y - other.m_SourcePoint.Pos2D.Y;

                    double denom = (s1_x * s2_y - s1_y * s2_x);
                    // A near-zero determinant means the segments are parallel or collinear. Such
                    // cases return false here even when the segments overlap.
                    if (Math.Abs(denom) < tolerance)
                    {
                        return (false);
                    }

                    double AmC_x, AmC_y, s, t;
                    AmC_x = other.m_SourcePoint.Pos2D.X - this.m_SourcePoint.Pos2D.X; ;
                    AmC_y = other.m_SourcePoint.Pos2D.Y - this.m_SourcePoint.Pos2D.Y;

                    // Both s and t must fall within [0, 1], so the crossing lies on both segments;
                    // the end points are included. For example, s = 0.5 puts the intersection at
                    // the midpoint of this segment.
                    s = (AmC_x * s2_y - AmC_y * s2_x) / denom;
                    if (s < 0.0 || s > 1.0)
                    {
                        return (false);
                    }

                    t = (AmC_x * s1_y - AmC_y * s1_x) / denom;
                    if (t < 0.0 || t > 1.0)
                    {
                        return (false);
                    }

                    // Collision detected
                    // Calculate the actual intersection point.
                    intersectionPoint = new ASPoint((m_SourcePoint.Pos2D.X + s * s1_x), (m_SourcePoint.Pos2D.Y + s * s1_y));

                    return (true);
                }

                return (false);
            }

            /// <summary>
            /// New intersections are appended to intersectionPoints, and existing entries are kept.
            /// Only the Polyline and Segment cases are handled; every other curve type throws.
            /// </summary>
            public override bool CalculateIntersectionPoints(ASCurveShape other, ref List<ASPoint> intersectionPoints, double tolerance = double.Epsilon)
            {
                bool Intersect = false;

                // Select representation based on type of the passed in curve shape.
                switch (other.CurveShape)
                {
                    case ASCurveShape.CurveShapeType.Polyline:
                        // The work is handed to the polyline, which checks each of its own parts
                        // against this segment.
                        Intersect = other.CalculateIntersectionPoints(this, ref intersectionPoints, tolerance);
                        break;
                    case ASCurveShape.CurveShapeType.Arc:
                        throw new ASGeometryException(
                            new NotImplementedException(),
                            "",
                            SeverityLevel.Unrecoverable
                            );
                    case ASCurveShape.CurveShapeType.Composite:
                        throw new ASGeometryException(
                            new NotImplementedException(),
                            "",
                            SeverityLevel.Unrecoverable
                            );
                    case ASCurveShape.CurveShapeType.Spline:
                        throw new ASGeometryException(
                            new NotImplementedException(),
                            "",
                            SeverityLevel.Unrecoverable
                            );
                    case ASCurveShape.CurveShapeType.Segment:
                        ASPoint p = null;
                        if (other.Intersects(this, ref p, tolerance))
                        {
                            intersectionPoints.Add(p);
                            Intersect = true;
                        }
                        break;
                    default:
                        throw new ASGeometryException(
                            new NotImplementedException(),
                            "",
                            SeverityLevel.Unrecoverable
                            );
                }
                return (Intersect);
            }

            /// <summary>
            /// Check if two segments are colinear.
            /// </summary>
            /// <param name="line">The segment to check against.</param>
            /// <returns>True if this segment is colinear with the input parameteter.</returns>
            public virtual bool IsColinear(ASSegment line)
            {
                ASVector3
                    v1 = new ASVector3(TargetPoint.Pos3D.X - SourcePoint.Pos3D.X,
                                        TargetPoint.Pos3D.Y - SourcePoint.Pos3D.Y,
                                        TargetPoint.Pos3D.Z - SourcePoint.Pos3D.Z),
                    v2 = new ASVector3(line.TargetPoint.Pos3D.X - line.SourcePoint.Pos3D.X,
                                        line.TargetPoint.Pos3D.Y - line.SourcePoint.Pos3D.Y,
                                        line.TargetPoint.Pos3D.Z - line.SourcePoint.Pos3D.Z);

                // Calculate the angle between the first segment and the X-axis.
                double angle1 = v1.CalculateAngle(ASVector3.s_XAxis);
                double angle2 = v2.CalculateAngle(ASVector3.s_XAxis);

                return (angle1 == angle2);
            }

            /// <summary>
            /// Calculate the distance between this segment and the other shape.
            /// </summary>
            /// <param name="other"></param>
            /// <returns></returns>
            public override double ComputeDistance(ASShape other, bool b3DDistance = true)
            {
                if (typeof(ASSegment).IsInstanceOfType(other))
                {
                    ASSegment otherSegment = (ASSegment)other;

                    if (b3DDistance)
                    {
                        ASVector3
                            v = new ASVector3(TargetPoint.Pos3D.X - SourcePoint.Pos3D.X,
                                               TargetPoint.Pos3D.Y - SourcePoint.Pos3D.Y,
                                               TargetPoint.Pos3D.Z - SourcePoint.Pos3D.Z),
                            u = new ASVector3(otherSegment.TargetPoint.Pos3D.X - otherSegment.SourcePoint.Pos3D.X,
                                              otherSegment.TargetPoint.Pos3D.Y - otherSegment.SourcePoint.Pos3D.Y,
                                              otherSegment.TargetPoint.Pos3D.Z - otherSegment.SourcePoint.Pos3D.Z);
                        return segmentDistance(new ASVector3(SourcePoint.Pos3D.X, SourcePoint.Pos3D.Y, SourcePoint.Pos3D.Z), v,
                                               new ASVector3(otherSegment.SourcePoint.Pos3D.X, otherSegment.SourcePoint.Pos3D.Y, otherSegment.SourcePoint.Pos3D.Z), u);
                    }
                    else
                    {
                        ASVector2
                            v = new ASVector2(TargetPoint.Pos3D.X - SourcePoint.Pos3D.X,
                                               TargetPoint.Pos3D.Y - SourcePoint.Pos3D.Y),
                            u = new ASVector2(otherSegment.TargetPoint.Pos3D.X - otherSegment.SourcePoint.Pos3D.X,
                                              otherSegment.TargetPoint.Pos3D.Y - otherSegment.SourcePoint.Pos3D.Y);
                        return segmentDistance(new ASVector3(SourcePoint.Pos3D.X, SourcePoint.Pos3D.Y, 0.0),
                                               new ASVector3(TargetPoint.Pos3D.X - SourcePoint.Pos3D.X, TargetPoint.Pos3D.Y - SourcePoint.Pos3D.Y, 0.0),
                                               new ASVector3(otherSegment.SourcePoint.Pos3D.X, otherSegment.SourcePoint.Pos3D.Y, 0.0),
                                               new ASVector3(otherSegment.TargetPoint.Pos3D.X - otherSegment.SourcePoint.Pos3D.X,
                                                             otherSegment.TargetPoint.Pos3D.Y - otherSegment.SourcePoint.Pos3D.Y, 0.0));
                    }
                }
                else if (typeof(ASPosition).IsInstanceOfType(other))
                {
                    // The closest point itself is discarded; only the distance set by the out
                    // parameter is returned.
                    double distance = 0.0;
                    ASPoint other_p = ((ASPosition)other).ComputeCenterPoint;
                    ASPoint thisp = this.CalculateClosestIntermediatePoint(other_p, out distance);
                    return (distance);
                }

                return (base.ComputeDistance(other, b3DDistance));
            }

            /// <summary>
            /// Calculate an intermediary point along the segment.
            /// </summary>
            /// <param name="proportion">A value between [0, 1], used to determine where along the segment to calculate the intermediary points.</param>
            /// <returns></returns>
            public override ASPoint CalculateIntermediatePoint(double proportion)
            {
                if (proportion <= 0.0)
                {
                    // Nothing to calculate, we return early.
                    return (this.SourcePoint);
                }
                else if (proportion >= 1.0)
                {
                    // Likewise nothing to calculate, because we're at our target point.
                    return (this.TargetPoint);
                }

                // If we're working with spherical coordinates then we calculate great circle intermediary points.
                if (this.SourcePoint.IsSpherical &&
                    this.TargetPoint.IsSpherical)
                {
                    ASSphereCoord2D<double> icoord =
                        this.m_SourcePoint.SpherePos2D.CalculateGCIntermediatePoint(
                            this.m_TargetPoint.SpherePos2D,
                            proportion
                            );

                    return (new ASPoint(icoord));
                }
                else if (this.SourcePoint.Is3DPoint && this.TargetPoint.Is3DPoint)
                {
                    ASVector3 v = new ASVector3(this.TargetPoint.Pos3D.X - this.SourcePoint.Pos3D.X,
                                                 this.TargetPoint.Pos3D.Y - this.SourcePoint.Pos3D.Y,
                                                 this.TargetPoint.Pos3D.Z - this.SourcePoint.Pos3D.Z);

                    ASPoint IntermediaryPos = this.SourcePoint + (v * proportion);

                    return (IntermediaryPos);
                }

                // If only one end is 3D, the 2D path is taken, so the result drops Z.
                ASVector2 v2 = new ASVector2(this.TargetPoint.Pos3D.X - this.SourcePoint.Pos3D.X,
                                              this.TargetPoint.Pos3D.Y - this.SourcePoint.Pos3D.Y);

                ASPoint IntermediaryPos2 = this.SourcePoint.As2DPoint + (v2 * proportion);

                return (IntermediaryPos2);
            }


            /// <summary>
            /// Check if two segment coincides or not.
            /// </summary>
            /// <param name="other">Other segment to check coinsidence with.</param>
            /// <param name="bIn3D">True if distance calculation shall be done in 3D-space.</param>
            /// <param name="tolerance">Minimum distance between source and target points to say that they coincide.</param>
            /// <returns></returns>
            public virtual bool Coincide(ASSegment other, bool bIn3D = false, double tolerance = double.Epsilon)
            {
                ASVector3
                    v11 = new ASVector3(this.SourcePoint, other.SourcePoint),
                    v22 = new ASVector3(this.TargetPoint, other.TargetPoint),
                    v12 = new ASVector3(this.SourcePoint, other.TargetPoint),
                    v21 = new ASVector3(this.TargetPoint, other.SourcePoint);

                if (!bIn3D)
                {
                    // Clearing Z on the difference vectors turns the comparison into a plan-view
                    // (2D) one.
                    v11.Z = 0;
                    v22.Z = 0;
                    v12.Z = 0;
                    v21.Z = 0;
                }

                // Comparing the root-sum-squares picks which end-to-end pairing to test. Both gaps
                // of that pairing must then be within tolerance.
                var n1 = Math.Sqrt(v11.Length * v11.Length + v22.Length * v22.Length);
                var n2 = Math.Sqrt(v12.Length * v12.Length + v21.Length * v21.Length);
                if (n1 < n2)
                {
                    return v11.Length <= tolerance && v22.Length <= tolerance;
                }
                return v12.Length <= tolerance && v21.Length <= tolerance;
            }

            /// <summary>
            /// Determines the point of the segment that is the closest to the given position, as well as
            /// the distance between the two. The distance is expressed in nautical miles, if this segment is based
            /// on [longitude, latitude] points, or as normal Cartesian distance if not.
            /// </summary>
            /// <param name="target">The point to which we'll calculate the shortest distance.</param>
            /// <param name="distance">A reference to the double instance in which we'll store the shortest distance.</param>
            /// <returns></returns>
            public override ASPoint CalculateClosestIntermediatePoint(ASPoint target, out double distance)
            {
                // Very crude calculation (based upon that the Earth is perfectly spherical) is done if all points are spherical,
                // in order to give a reasonable estimate of the ballpark distance to the point, which will then be the
                // basis for more fine grained adjustments (e.g. elevation)
                if (this.SourcePoint.IsSpherical && this.TargetPoint.IsSpherical && target.IsSpherical)
                {
                    SqlGeography tgeo = SqlGeography.Parse(target.ToWKTString());
                    // SRID 4326 is set so the target uses the same spatial reference as
                    // GetGeography; STDistance across different SRIDs yields null.
                    tgeo.STSrid = new SqlInt32(4326);

                    SqlGeography thisgeo = this.GetGeography;

                    double d = tgeo.STDistance(thisgeo).Value;

                    // Give distance in Nautical Miles for convenience.
                    distance = d / 1852.0;

                    // The buffer is made slightly larger than the exact distance so it reaches the
                    // segment. For example, d = 50 m gives 0.05 m, which is raised to the 0.1
                    // minimum; d = 5000 m gives 5 m.
                    var rt_tolerance = d * INTERSECT_TOLERANCE_FACTOR;
                    if (rt_tolerance < MIN_INTERSECT_TOLERANCE) { rt_tolerance = MIN_INTERSECT_TOLERANCE; }

                    // The buffer's overlap with the segment is a small piece around the closest
                    // point, which may come out as a point, a line string or several line strings.
                    SqlGeography outp = tgeo.STBuffer(d + rt_tolerance).STIntersection(thisgeo);

                    // A multi-part result is reduced to its start point before the checks below.
                    if (outp.ToString().Contains("MULTILINESTRING"))
                    {
                        outp = outp.STStartPoint();
                    }

                    // If the overlap is a line piece, its first vertex is used as the closest
                    // point.
                    if (outp.ToString().Contains("LINESTRING"))
                    {
                        // Convert to ASPoint.
                        ASShape f = FromGeography(outp).FirstOrDefault();
                        if (f is ASSegment) return (f as ASSegment).SourcePoint;
                        else if (f is ASPolyline) return (f as ASPolyline).First();
                        else throw new NotSupportedException();
                    }

                    return (ASPoint.FromWKT(outp.ToString()));
                }

                // Calculate the intermediate point on the segment that is the closest to 
                // the target position.
                ASPoint intermediaryPos = null;

                if (this.SourcePoint.Is3DPoint && this.TargetPoint.Is3DPoint)
                {
                    ASVector3 v = new ASVector3(this.TargetPoint.Pos3D.X - this.SourcePoint.Pos3D.X,
                                                 this.TargetPoint.Pos3D.Y - this.SourcePoint.Pos3D.Y,
                                                 this.TargetPoint.Pos3D.Z - this.SourcePoint.Pos3D.Z);

                    ASVector3 v1 = new ASVector3(target.Pos3D.X - this.SourcePoint.Pos3D.X,
                                                  target.Pos3D.Y - this.SourcePoint.Pos3D.Y,
                                                  target.Pos3D.Z - this.SourcePoint.Pos3D.Z);

                    double vLen = v.Length;

                    // If the two points are too close for proper calculation, we simply return
                    // the source point.
                    if (Math.Abs(vLen) < 0.001) // Hardcoded heuristics
                    {
                        distance = this.SourcePoint.CalculateDistance(target);
                        if (this.TargetPoint.CalculateDistance(target) < distance)
                        {
                            distance = this.TargetPoint.CalculateDistance(target);
                            return (this.TargetPoint);
                        }

                        return (this.SourcePoint);
                    }

                    double vv1, v1v, vv;
                    vv1 = v1.X * v.X;
                    v1v = v1.Y * v.Y;
                    vv = v1.Z * v.Z;

                    // The projection fraction is dot(v1, v) / |v|². For example, with v = (10, 0,
                    // 0) and v1 = (4, 3, 0) the result is 40/100 = 0.4. Values outside [0, 1] are
                    // clamped by CalculateIntermediatePoint to the nearest end.
                    double proportion = (vv1 + v1v + vv) / (vLen * vLen);

                    intermediaryPos = this.CalculateIntermediatePoint(proportion);
                }
                else
                {
                    // We only do 2D calculations.
                    ASVector2 v = new ASVector2(this.TargetPoint.Pos3D.X - this.SourcePoint.Pos3D.X,
                                                 this.TargetPoint.Pos3D.Y - this.SourcePoint.Pos3D.Y);

                    ASVector2 v1 = new ASVector2(target.Pos2D.X - this.SourcePoint.Pos2D.X,
                                                  target.Pos2D.Y - this.SourcePoint.Pos2D.Y);

                    double vLen = v.Length;

                    // If the two points are too close for proper calculation, we simply return
                    // the source point.
                    if (Math.Abs(vLen) < 0.0001) // Hardcoded heuristics
                    {
                        distance = this.SourcePoint.CalculateDistance(target);
                        if (this.TargetPoint.CalculateDistance(target) < distance)
                        {
                            distance = this.TargetPoint.CalculateDistance(target);
                            return (this.TargetPoint);
                        }

                        return (this.SourcePoint);
                    }

                    double vv1, v1v;
                    vv1 = v1.X * v.X;
                    v1v = v1.Y * v.Y;

                    double proportion = (vv1 + v1v) / (vLen * vLen);

                    intermediaryPos = this.CalculateIntermediatePoint(proportion);
                }

                // Determine the distance between the intermediaryPoint and the target point.
                distance = intermediaryPos.CalculateDistance(target);
                return (intermediaryPos);
            }

            /// <summary>
            /// Determine whether a point is left of this segment in terms of the order
            /// in which we've defined our end points. Let source point be the potential
            /// left hand point, mapped to the origin, and then use the vector product to 
            /// determine rotation direction. If we have a clockwise rotation, we're left of another.
            /// </summary>
            /// <param name="target">The point to determine position to.</param>
            /// <returns>True if we're left</returns>
            public virtual bool IsLeftOf(ASPoint target)
            {
                return (this.counterClockWise(target));
            }

            /// <summary>
            /// This is half the length, so it is the radius of the circle whose diameter is the
            /// segment.
            /// </summary>
            public override double ComputeRadius
            {
                // Forward to length
                get { return (Length / 2.0); }
            }

            #region Private methods

            /// <summary>
            /// Shortest distance between segment p1 + s·d1 and segment p2 + t·d2, with s and t in [0, 1].
            /// </summary>
            private static double segmentDistance(ASVector3 p1, ASVector3 d1, ASVector3 p2, ASVector3 d2)
            {
                double rx = p1.X - p2.X, ry = p1.Y - p2.Y, rz = p1.Z - p2.Z;
                double a = d1.X * d1.X + d1.Y * d1.Y + d1.Z * d1.Z;
                double e = d2.X * d2.X + d2.Y * d2.Y + d2.Z * d2.Z;
                double f = d2.X * rx + d2.Y * ry + d2.Z * rz;
                double s = 0.0, t = 0.0;

                if (a <= double.Epsilon && e <= double.Epsilon)
                {
                    // Both segments are points.
                }
                else if (a <= double.Epsilon)
                {
                    t = Math.Max(0.0, Math.Min(1.0, f / e));
                }
                else
                {
                    double c = d1.X * rx + d1.Y * ry + d1.Z * rz;
                    if (e <= double.Epsilon)
                    {
                        s = Math.Max(0.0, Math.Min(1.0, -c / a));
                    }
                    else
                    {
                        double b = d1.X * d2.X + d1.Y * d2.Y + d1.Z * d2.Z;
                        double denom = a * e - b * b;
                        s = denom > 0.0 ? Math.Max(0.0, Math.Min(1.0, (b * f - c * e) / denom)) : 0.0;
                        t = (b * s + f) / e;
                        if (t < 0.0)
                        {
                            t = 0.0;
                            s = Math.Max(0.0, Math.Min(1.0, -c / a));
                        }
                        else if (t > 1.0)
                        {
                            t = 1.0;
                            s = Math.Max(0.0, Math.Min(1.0, (b - c) / a));
                        }
                    }
                }

                double dx = rx + d1.X * s - d2.X * t;
                double dy = ry + d1.Y * s - d2.Y * t;
                double dz = rz + d1.Z * s - d2.Z * t;
                return Math.Sqrt(dx * dx + dy * dy + dz * dz);
            }

            /// <summary>
            /// Determine if segment is rotated counter clock wise from another instance, using the vector product of the two segments.
            /// </summary>
            /// <param name="pos">The point to determine position to.</param>
            /// <returns>True if we're left</returns>
            protected virtual bool counterClockWise(ASPoint pos)
            {
                ASVector3
                   v = new ASVector3(this.TargetPoint.Pos3D.X - pos.Pos3D.X,
                                       this.m_TargetPoint.Pos3D.Y - pos.Pos3D.Y,
                                       this.TargetPoint.Pos3D.Z - pos.Pos3D.Z),

                   w = new ASVector3(this.TargetPoint.Pos3D.X - this.SourcePoint.Pos3D.X,
                                       this.TargetPoint.Pos3D.Y - this.SourcePoint.Pos3D.Y,
                                       this.TargetPoint.Pos3D.Z - this.SourcePoint.Pos3D.Z);

                // Rotation must be done about the Z axis, since we're in the X-Y plane.
                ASVector3 v1 = w.CrossProduct(v);
                var rotationDirection = Math.Sign(v1.Z);

                return (rotationDirection < 0);
            }

            #endregion

            public override bool IsBoundarySpherical()
            {
                return (m_SourcePoint.IsSpherical && m_TargetPoint.IsSpherical);
            }

            /// <summary>
            /// The end points are written in whatever axis order Coordinate.ToWKTString uses;
            /// FromGeography and SqlGeography.Parse rely on that output.
            /// </summary>
            public override string ToWKTString()
            {
                // Calculate the Well Known Text representation of a segment.
                // LINESTRING(<src-posX> <src-posY>, <tgt-posX> <tgt-posY>)
                return (String.Format("LINESTRING ({0}, {1})", m_SourcePoint.Coordinate.ToWKTString(), m_TargetPoint.Coordinate.ToWKTString()));
            }

            /// <summary>
            /// These are used only by CalculateClosestIntermediatePoint, as a fraction of the
            /// distance in meters and as a minimum in meters.
            /// </summary>
            private static double INTERSECT_TOLERANCE_FACTOR = 0.001;
            private static double MIN_INTERSECT_TOLERANCE = 0.1;

            // Attributes
            private ASPoint m_SourcePoint = new ASPoint(ASPoint.Origo);
            /// <summary>
            /// Default-constructed segments have both ends at the origin, so they are zero-length
            /// rather than null.
            /// </summary>
            private ASPoint m_TargetPoint = new ASPoint(ASPoint.Origo);
        }
    }
}
