/*
 * Holds a list of geographic areas and answers lookups on it: by exact name, by name prefix, by
 * the area that contains a spherical position, and by where a segment crosses area borders.
 * Construction links areas whose bounding boxes intersect as mutual neighbours. Those neighbour
 * lists later decide which areas share each border crossing. Point location runs a cheap bounds
 * check before the exact inside test: a bounding box, or a SQL Server geography envelope for boxes
 * flagged as spherically revolved. Border crossings are keyed by their rounded fraction along the
 * segment, with a rounding step taken from the tolerance, so nearby hits merge into one entry.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using Coords = SelnoTix.Utility.ASGeometry.Coordinates;
using Microsoft.SqlServer.Types;

namespace SelnoTix.ASGeography.Mediator
{
    public class MGISRepository : IMGISRepository
    {
        /// <summary>
        /// The constructor stores the caller's list itself, not a copy, and GetAllAreas hands the
        /// same list back. Changes made through either reference show up in every lookup until
        /// Clean swaps in a new list.
        /// </summary>
        private List<IEGeoArea> m_Areas;


        /// <summary>
        /// Neighbour links are built here, once, from the areas present at construction; areas
        /// added to the list later get no links.
        /// </summary>
        protected MGISRepository(List<IEGeoArea> areas)
        {
            m_Areas = areas;
            // initialiseAdjacentAreas is virtual, so an override in a derived type runs here
            // before that type's own constructor body.
            initialiseAdjacentAreas();
        }

        /// <summary>
        /// Links each pair whose bounding boxes intersect in both directions. The Contains check
        /// stops a pair from being added twice when the loop reaches the other area. A read-only
        /// neighbour list (a territory hands out a copy) is not linked.
        /// </summary>
        protected virtual void initialiseAdjacentAreas()
        {
            foreach (IEGeoArea country in m_Areas)
            {
                ASBoundingBox bBox = country.GeoSurface.ComputeBoundingBox;
                foreach (IEGeoArea adjCountry in from ac in m_Areas where ((ac != country) && (ac.AdjacentAreas != null) && (!ac.AdjacentAreas.IsReadOnly) && (!ac.AdjacentAreas.Contains(country)) && (ac.GeoSurface.ComputeBoundingBox.Intersects(bBox))) select ac)
                {
                    country.AdjacentAreas.Add(adjCountry);
                    adjCountry.AdjacentAreas.Add(country);
                }
            }
        }
        /// <summary>
        /// Returns the backing list itself, so callers can modify the repository's contents through
        /// it.
        /// </summary>
        public ICollection<IEGeoArea> GetAllAreas()
        {
            return m_Areas;
        }

        /// <summary>
        /// Matches are copied into a new list, so the result is a snapshot. StartsWith(string)
        /// compares using the current culture, an empty prefix matches every area, and a null
        /// prefix throws ArgumentNullException.
        /// </summary>
        public IEnumerable<IEGeoArea> GetAllAreasStartingWith(string str)
        {
            return new List<IEGeoArea>(from c in m_Areas where c.AreaName.StartsWith(str) select c);
        }
      
        /// <summary>
        /// String == is an exact, case-sensitive ordinal match. Find returns the first match in
        /// list order, or null when none matches.
        /// </summary>
        public IEGeoArea GetArea(string str)
        {
            return m_Areas.Find(c => c.AreaName == str);
        }

        /// <summary>
        /// Areas are tried in list order and the first one containing the position wins, so
        /// overlapping areas resolve to the earlier one. With no match, area is null and the result
        /// is false.
        /// </summary>
        public bool TryLocateArea(Coords.ISphericalCoordinate pos, out IEGeoArea area)
        {
            ASPoint point = new ASPoint(pos);
            foreach (IEGeoArea curArea in m_Areas)
            {
                ASBoundingBox aBBox = curArea.GeoSurface.ComputeBoundingBox;
                // For boxes not flagged as revolved, a position failing IsSphericalInside skips
                // the costlier GeoSurface.IsInside test, and the continue keeps such areas off the
                // SqlGeography path.
                if (!aBBox.IsSphericalRevolved)
                {
                    if (aBBox.IsSphericalInside(pos, false))
                    {
                        if (curArea.GeoSurface.IsInside(point))
                        {
                            area = curArea;
                            return true;
                        }
                    }

                    continue;
                }
                // The surface is reparsed from WKT on every call. EnvelopeAngle is the largest
                // angle, in degrees, from the envelope centre to any point of the shape.
                SqlGeography sGeography = SqlGeography.Parse(curArea.GeoSurface.ToWKTString()).MakeValid();
                double dEnvelopeAngle = sGeography.EnvelopeAngle().Value;
                // An envelope angle of 180 or more spans at least a hemisphere, so no distance cut
                // applies and the exact test decides. Otherwise a point farther from the centre
                // than the envelope angle cannot lie inside: with an angle of 10, a point 12
                // degrees away is skipped.
                if (dEnvelopeAngle < 180 && (angleBetween(sGeography.EnvelopeCenter(), SqlGeography.Parse($"POINT ({point.ToWKTString()})")) > dEnvelopeAngle))
                    continue;

                if (curArea.GeoSurface.IsInside(point))
                {
                    area = curArea;
                    return true;
                }
            }

            area = null;
            return false;
        }

        /// <summary>
        /// Great-circle angle in degrees, from the spherical law of cosines. For (0,0) and (0,90),
        /// c = cos 90° = 0 and Acos(0) gives 90 degrees. Clamping keeps rounding results like
        /// 1.0000000002 from making Acos return NaN.
        /// </summary>
        private static double angleBetween(SqlGeography a, SqlGeography b)
        {
            double lat1 = a.Lat.Value * Math.PI / 180, lon1 = a.Long.Value * Math.PI / 180;
            double lat2 = b.Lat.Value * Math.PI / 180, lon2 = b.Long.Value * Math.PI / 180;
            double c = Math.Sin(lat1) * Math.Sin(lat2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Cos(lon2 - lon1);
            return Math.Acos(Math.Max(-1.0, Math.Min(1.0, c))) * 180 / Math.PI;
        }

        /// <summary>
        /// retVal is null when the segment is too short and an empty list when nothing is crossed.
        /// Otherwise it holds each crossed area's points as a block, sorted by fraction along the
        /// segment.
        /// </summary>
        public bool TryLocateBorderIntersections(ASSegment segment, out List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>> retVal, double fTolerance )
        {
            double fSegmentLength = segment.Length;
            double fToleranceDivisor = 1;
            // The divisor is 10^(-round(log10 tol)): 0.001 gives 1000, 0.004 gives 100 (log10 is
            // -2.40, rounded to -2), and 50 gives 0.01. A zero, negative or 10000-plus tolerance
            // leaves 1, so fractions round to whole numbers.
            if (fTolerance > 0 && fTolerance < 10000)
            {
                double fBaseTolerance = Math.Round(Math.Log10(fTolerance));
                if (fBaseTolerance < -200)
                    fBaseTolerance = -200;
                fToleranceDivisor = Math.Pow(10, -fBaseTolerance);
                if (Double.IsInfinity(fToleranceDivisor)) 
                    fToleranceDivisor = 1;
            }

            // Math.Abs makes a negative tolerance act as its magnitude for this length cut.
            if (fSegmentLength <= Math.Abs(fTolerance))
            {
                retVal = null;
                return false;
            }

            retVal = new List<Tuple<double, ASPosition, IEnumerable<IEGeoArea>>>();
            
            ASBoundingBox segmentBBox = segment.ComputeBoundingBox;
            // AsParallel runs the bounding-box and CanIntersect filters concurrently. Without
            // AsOrdered, areas arrive in no guaranteed order, so the per-area blocks in retVal
            // have unspecified order. The loop body runs on the calling thread.
            foreach (IEGeoArea area in from a in m_Areas.AsParallel() where a.GeoSurface.ComputeBoundingBox.Intersects(segmentBBox) && a.GeoSurface.CanIntersect(segment) select a)
            {
                IEnumerable<SelnoTix.Utility.ASGeometry.Shapes.ASShape> intersections = area.GeoSurface.ComputeBorderIntersections(segment, fTolerance);
                if (intersections != null && intersections.Count() > 0)
                {
                    // A fresh dictionary per area keeps equal fractions from different areas as
                    // separate entries.
                    Dictionary<double, Tuple<ASPosition, IEnumerable<IEGeoArea>>> intersectionPoints = new Dictionary<double, Tuple<ASPosition, IEnumerable<IEGeoArea>>>();
                    foreach (ASShape intersection in intersections)
                    {
                        if (intersection is ASPositionSet)
                        {
                            foreach (ASPosition point in (intersection as ASPositionSet))
                            {
                                // The set holds the area plus each neighbour whose surface
                                // contains the point within tolerance, tested with the 2D position
                                // even for 3D points. Union and Where are deferred, so these tests
                                // run whenever a caller enumerates the set, against the neighbour
                                // lists as they are then.
                                IEnumerable<IEGeoArea> intersectingCountries = new []{area}.Union(area.AdjacentAreas.Where( (a => a.GeoSurface.IsInside(new ASPoint(point.SpherePos2D), fTolerance))));    
                                if (point is ASPosition2D)
                                    addPoint(new ASPoint((point as ASPosition2D).SpherePos2D), segment, intersectingCountries, intersectionPoints, fToleranceDivisor, fSegmentLength);
                                else
                                    addPoint(new ASPoint((point as ASPosition3D).SpherePos3D), segment, intersectingCountries, intersectionPoints, fToleranceDivisor, fSegmentLength);
                            }
                        }
                        else if (intersection is ASPosition)
                        {
                            var point = intersection as ASPosition;
                            IEnumerable<IEGeoArea> intersectingCountries = new[] { area }.Union(area.AdjacentAreas.Where((a => a.GeoSurface.IsInside(new ASPoint(point.SpherePos2D), fTolerance))));
                            if (point is ASPosition2D)
                                addPoint(new ASPoint((point as ASPosition2D).SpherePos2D), segment, intersectingCountries, intersectionPoints, fToleranceDivisor, fSegmentLength);
                            else
                                addPoint(new ASPoint((point as ASPosition3D).SpherePos3D), segment, intersectingCountries, intersectionPoints, fToleranceDivisor, fSegmentLength);
                        }
                        else if (intersection is ASSegment)
                        {
                            // Only the two endpoints of an overlapping edge are recorded, each
                            // with its own neighbour test.
                            var edge = intersection as ASSegment;
                            ASPoint firstPoint = edge.SourcePoint;
                            IEnumerable<IEGeoArea> intersectingCountries = new[] { area }.Union(area.AdjacentAreas.Where((a => a.GeoSurface.IsInside(new ASPoint(firstPoint.SpherePos2D), fTolerance))));
                            addPoint(firstPoint, segment, intersectingCountries, intersectionPoints, fToleranceDivisor, fSegmentLength);
                            ASPoint lastPoint = edge.TargetPoint;
                            intersectingCountries = new[] { area }.Union(area.AdjacentAreas.Where((a => a.GeoSurface.IsInside(new ASPoint(lastPoint.SpherePos2D), fTolerance))));
                            addPoint(lastPoint, segment, intersectingCountries, intersectionPoints, fToleranceDivisor, fSegmentLength);
                        }
                    }
                    
                    if (intersectionPoints.Count > 0)
                    {
                        // Shapes other than position sets, positions and segments add nothing.
                        // Each area's entries are appended in ascending fraction.
                        retVal.AddRange(from i in intersectionPoints orderby i.Key select new Tuple<double, ASPosition, IEnumerable<IEGeoArea>>(i.Key, i.Value.Item1, i.Value.Item2));
                    }
                }
            }

            return (retVal.Count > 0);
        }

        /// <summary>
        /// The parameter is the distance from the segment source divided by segment length, rounded
        /// to the tolerance step. With divisor 1000, distance 3.3334 and length 10, 333.34 rounds
        /// to 333, giving 0.333. Math.Round here rounds halves to even.
        /// </summary>
        private void addPoint(ASPoint point, ASSegment segment, IEnumerable<IEGeoArea> intersectingCountries, Dictionary<double, Tuple<ASPosition, IEnumerable<IEGeoArea>>> intersectionPoints, double tolerance, double segmentLength)
        {
            double parameter = Math.Round(tolerance * segment.SourcePoint.SpherePos2D.CalcDistanceTo(point.SpherePos2D, true) / segmentLength) / tolerance;
            if (intersectionPoints.ContainsKey(parameter))
            {
                var tmpPoint = intersectionPoints[parameter].Item1;
                // Two different hits with the same rounded fraction are replaced by the midpoint
                // of the segment between them. A 2D side is lifted to 3D with the other point's
                // elevation.
                if (tmpPoint.SpherePos2D != point.SpherePos2D)
                {
                    ASSegment edge; 
                    if (intersectionPoints[parameter].Item1 is ASPosition2D)
                    {
                        if (point.Is3DPoint)
                            edge = new ASSegment(new ASPoint(new Coords.ASSphereCoord3D<double,double>(intersectionPoints[parameter].Item1.SpherePos2D.Lat, intersectionPoints[parameter].Item1.SpherePos2D.Lon, point.SpherePos3D.Elevation)), new ASPoint(point));
                        else
                            edge = new ASSegment(intersectionPoints[parameter].Item1.SpherePos2D, point.SpherePos2D);
                    }
                    else if (point.Is3DPoint)
                    {
                        edge = new ASSegment(intersectionPoints[parameter].Item1.SpherePos3D, point.SpherePos3D);
                    }
                    else
                    {
                        Coords.ASSphereCoord3D<double, double> pt3DPosition = new Coords.ASSphereCoord3D<double, double>(point.SpherePos2D.Lat, point.SpherePos2D.Lon, point.SpherePos3D.Elevation);
                        edge = new ASSegment(intersectionPoints[parameter].Item1.SpherePos3D, pt3DPosition);
                    }

                    tmpPoint = new ASPosition2D(edge.ComputeCenterPoint.SpherePos3D);
                }

                // The newer hit's countries replace the stored ones, even when the position is
                // unchanged.
                intersectionPoints[parameter] = new Tuple<ASPosition, IEnumerable<IEGeoArea>>(tmpPoint, intersectingCountries);
            }
            else if (point.Is3DPoint)
            {
                intersectionPoints.Add(parameter, new Tuple<ASPosition, IEnumerable<IEGeoArea>>(new ASPosition3D(point), intersectingCountries));
            }
            else if( segment.SourcePoint.Is3DPoint && segment.TargetPoint.Is3DPoint)
            {
                double sElevation = segment.SourcePoint.SpherePos3D.Elevation;
                double tElevation = segment.TargetPoint.SpherePos3D.Elevation;
                // Elevation is interpolated linearly by the rounded fraction: source 100, target
                // 300 and fraction 0.25 give 150.
                var pos3DPoint = new Coords.ASSphereCoord3D<double, double>(point.SpherePos2D.Lat, point.SpherePos2D.Lon, sElevation + ((tElevation - sElevation) * parameter));
                intersectionPoints.Add(parameter, new Tuple<ASPosition, IEnumerable<IEGeoArea>>( new ASPosition3D(new ASPoint(pos3DPoint)), intersectingCountries));
            }
            else
                intersectionPoints.Add(parameter, new Tuple<ASPosition, IEnumerable<IEGeoArea>>(new ASPosition2D(point), intersectingCountries));
        }

        public IEGeoArea GetData(string key)
        {
            return GetArea(key);
        }

        public bool ContainsKey(string key)
        {
            // Uses the same exact name match as GetArea.
            return m_Areas.Find(c => c.AreaName == key) != null;
        }

        public bool ContainsValue(IEPoliticalAreaUnit value)
        {
            // == between interface-typed references compares identity. ContainsValue(IEGeoArea)
            // instead uses List.Contains, which calls Equals and so honours an override.
            return (m_Areas.Any(e => e == value));
        }

        public ICollection<IEGeoArea> GetAllData()
        {
            return GetAllAreas();
        }

        public IEnumerator<IEGeoArea> GetEnumerator()
        {
            // The live list is enumerated, so changing it mid-enumeration makes the next MoveNext
            // throw InvalidOperationException.
            return m_Areas.GetEnumerator();
        }

        public bool ContainsValue(IEGeoArea value)
        {
            return m_Areas.Contains(value);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_Areas.GetEnumerator();
        }

        /// <summary>
        /// Drops the areas; the manager builds a new repository when asked to update.
        /// </summary>
        public void Clean()
        {
            // Lists handed out earlier by GetAllAreas still hold the old areas, and neighbour
            // links between those areas are left as they were.
            m_Areas = new List<IEGeoArea>();
        }
    }
}
