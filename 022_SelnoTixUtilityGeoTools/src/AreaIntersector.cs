/*
 * Splits a flight route into stretches, one per airspace area, using SQL Server geography types in
 * SRID 4326 (WGS 84) and well-known text (WKT) in both directions. SimpleIntersector takes the
 * shortest path: it intersects the whole route line with every area, records in-area and direct
 * distances per area, and adds what is left outside all areas. GetIntersections runs a longer
 * pipeline through GetCrossings. It intersects each leg with the relevant areas, builds an ordered
 * list of points with entries and exits, settles which area each point leads into, and groups the
 * points into sections. The only state the class holds is the lookup; every call builds its own
 * lists.
 */
namespace SelnoTix.Utility.GeoTools
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlTypes;
    using System.Globalization;
    using System.Linq;
    using System.Text;

    using Microsoft.SqlServer.Types;

    using SelnoTix.Geography.Calculations;

    public class AreaIntersector
    {
        /// <summary>
        /// Supplies every candidate area; both SimpleIntersector and GetAreasOfInterest query it on
        /// each call, and nothing is cached here.
        /// </summary>
        private IAirspaceLookup Lookup;

        /// <summary>
        /// Every geography built here uses this SRID, so area geographies from the lookup must
        /// share it for the intersection and union calls to work between them.
        /// </summary>
        private const int Srid = 4326;

        /// <summary>
        /// Used three ways: as the threshold on Distance results below which two points are merged,
        /// as the margin a stretch must win by in BattleForLongestStretch, and as the coordinate
        /// offset in GetLineFromPoint.
        /// </summary>
        private const double delta = 0.001; // some kind of tolerance value in Degrees

        public AreaIntersector(IAirspaceLookup lookup)
        {
            this.Lookup = lookup;
        }

        /// <summary>
        /// Each area the route line touches gets one entry. Its in-area distance is the summed
        /// length of the intersection's vertices, and its direct distance is the chord between
        /// them. A final entry with an empty AreaInfo holds the part of the route outside every
        /// touched area.
        /// </summary>
        public ISectionList SimpleIntersector(IList<IPoint> route)
        {

            SectionList lst = new SectionList();

            IList<IArea> list = this.Lookup.GetAllAreas();

            SqlGeography geoLine = SqlGeography.STLineFromText(this.GetLineText(route), Srid);

            // Geography operations below need a valid instance, so an invalid route line, such as
            // one that retraces itself, is repaired first.
            if (geoLine.STIsValid() == SqlBoolean.False)
            {
                geoLine = geoLine.MakeValid();
            }

            // Starting from an empty collection makes the first STUnion return just the first
            // area's geometry.
            SqlGeography unionGeo = SqlGeography.STGeomFromText(new SqlChars("GEOMETRYCOLLECTION EMPTY"), Srid);
            SqlString linestring = new SqlString("LINESTRING");
            SqlString mlinestring = new SqlString("MULTILINESTRING");

            foreach (IArea area in list)
            {
                if (area.Geo.STIntersects(geoLine))
                {
                    double distanceInArea = 0;
                    double distance = 0;

                    // The union grows before the intersection type is checked, so areas touched
                    // only at a point are also removed from the route when the outside remainder
                    // is computed.
                    unionGeo = unionGeo.STUnion(area.Geo);
                    SqlGeography interGeo = area.Geo.STIntersection(geoLine);

                    if (interGeo.STGeometryType() == linestring)
                    {
                        distanceInArea = 0;
                        var pointsInArea = this.GetLinePoints(interGeo.ToString(), area.Info);

                        // For n vertices this sums n-1 neighbour distances; with vertices P, Q, R
                        // the result is d(P,Q)+d(Q,R), while the direct distance below is d(P,R).
                        for (int i = 0; i < pointsInArea.Count() - 1; i++)
                        {
                            distanceInArea += this.Distance(
                                pointsInArea[i],
                                pointsInArea[i + 1]);
                        }

                        distance = this.Distance(
                            pointsInArea.First(),
                            pointsInArea.Last());
                    }
                    else if (interGeo.STGeometryType() == mlinestring)
                    {
                        var mlPointsInArea = this.GetPointsFromMultiLineString(interGeo.ToString(), area.Info);

                        distanceInArea = 0;
                        distance = 0;

                        for (int k = 0; k < mlPointsInArea.Count(); k++)
                        {
                            for (int j = 0; j < mlPointsInArea[k].Count() - 1; j++)
                            {
                                distanceInArea += this.Distance(
                                    mlPointsInArea[k][j],
                                    mlPointsInArea[k][j + 1]);
                            }

                            // For a multi-piece intersection the direct value is the sum of each
                            // piece's own chord. For pieces A-B and C-D it is d(A,B)+d(C,D), not
                            // d(A,D).
                            distance += this.Distance(
                               mlPointsInArea[k].First(),
                               mlPointsInArea[k].Last());
                        }
                    }
                    else
                    {
                        distanceInArea = 0;
                        distance = 0;
                    }

                    // Added for every intersecting area, so areas whose intersection is only a
                    // point appear with zero distances.
                    lst.AddArea(area.Info, distanceInArea, distance);
                }
            }

            double length = 0;
            double direct = 0;

            // Subtracting the union of all touched areas leaves only the route parts that lie in
            // no area.
            SqlGeography space = geoLine.STDifference(unionGeo);

            if (space.STGeometryType() == linestring)
            {
                var points = this.GetLinePoints(space.ToString(), new AreaInfo());

                length = 0;

                for (int i = 0; i < points.Count() - 1; i++)
                {
                    length += this.Distance(
                        points[i],
                        points[i + 1]);
                }

                direct = this.Distance(
                    points.First(),
                    points.Last());

            }
            else if (space.STGeometryType() == mlinestring)
            {
                var points = this.GetPointsFromMultiLineString(space.ToString(), new AreaInfo());

                length = 0;

                for (int i = 0; i < points.Count(); i++)
                {
                    for (int j = 0; j < points[i].Count() - 1; j++)
                    {
                        length += this.Distance(
                            points[i][j],
                            points[i][j + 1]);
                    }
                }

                // The direct value for a multi-piece remainder is the chord of the first piece
                // only, while the length covers all pieces.
                direct += this.Distance(
                   points.First().First(), points.First().Last());
            }
            else
            {
                length = 0;
                direct = 0;
            }

            // Always appended last, with zero values when the route lies entirely inside areas.
            lst.AddArea(new AreaInfo(), length, direct);

            return lst;
        }

        /// <summary>
        /// Walks the crossing points and adds up path length. A section closes wherever a point's
        /// ToArea differs from its FromArea, and also at the last point. The section is stored
        /// under the FromArea of the closing point, with its direct distance measured from the
        /// previous closing point.
        /// </summary>
        public ISectionList GetIntersections(IList<IPoint> route)
        {
            IList<IPoint> result = this.GetCrossings(route);

            SectionList lst = new SectionList();
            double length = 0;
            Point start = new Point();
            Point end = new Point();

            // Requires GetCrossings to return at least one point, which takes a route of at least
            // two points.
            start.Lat = result[0].Lat;
            start.Lon = result[0].Lon;

            for (int i = 0; i < result.Count(); i++)
            {
                if (i > 0)
                {
                    length += this.Distance(result[i], result[i - 1]);
                }

                if (!result[i].ToArea.Equals(result[i].FromArea) || i == result.Count() - 1)
                {
                    end.Lat = result[i].Lat;
                    end.Lon = result[i].Lon;

                    // Short stretches outside any area, with length 0.1 or less in Distance units,
                    // are not stored. Their length is not reset, so it is added to the next stored
                    // section, while start still moves to this point.
                    if (length > 0 && (length > 0.1 || !this.IsAreaEmpty(result[i].FromArea)))
                    {
                        double direct = this.Distance(start, end);

                        lst.AddArea(result[i].FromArea, length, direct);

                        length = 0;
                    }

                    start.Lat = result[i].Lat;
                    start.Lon = result[i].Lon;
                }
            }

            return lst;
        }

        /// <summary>
        /// Narrows the areas to those the whole route line touches before the per-leg work, so each
        /// leg is tested only against relevant areas.
        /// </summary>
        public IList<IPoint> GetCrossings(IList<IPoint> route)
        {
            List<IArea> areasOfInterest = this.GetAreasOfInterest(route);

            return this.GetCrossings(route, areasOfInterest);
        }

        private List<IArea> GetAreasOfInterest(IList<IPoint> route)
        {
            List<IArea> areasOfInterest = new List<IArea>();

            IList<IArea> list = this.Lookup.GetAllAreas();

            // Built and repaired the same way as in SimpleIntersector, so both paths select the
            // same areas.
            SqlGeography geoLine = SqlGeography.STLineFromText(this.GetLineText(route), Srid);

            if (geoLine.STIsValid() == SqlBoolean.False)
            {
                geoLine = geoLine.MakeValid();
            }

            foreach (IArea area in list)
            {
                if (area.Geo.STIntersects(geoLine))
                {
                    areasOfInterest.Add(area);
                }
            }

            return areasOfInterest;
        }

        /// <summary>
        /// The order matters. Segments must exist before they are merged into the point list. Entry
        /// and exit pairs at the same point must cancel before in-area membership is propagated,
        /// and membership must be complete before CreateResultList decides each point's areas.
        /// </summary>
        public IList<IPoint> GetCrossings(IList<IPoint> route, List<IArea> areaList)
        {
            List<InternList> listOfLineSegments = this.GetLineSegments(route, areaList);

            List<InternPoint> finalList = this.GetFinalList(route, listOfLineSegments);

            this.AdjustEntryExit(finalList);

            this.PropagateInAreaInformation(finalList);

            return this.CreateResultList(finalList);
        }

        /// <summary>
        /// Produces one InternList per leg (route[i] to route[i+1]). Each one is seeded with the
        /// leg's start point and receives, for every area piece on that leg, its start as an entry
        /// and its end as an exit.
        /// </summary>
        private List<InternList> GetLineSegments(
            IList<IPoint> route,
            List<IArea> areaList)
        {
            List<InternList> listOfLineSegments = new List<InternList>();

            for (int index = 0; index < route.Count - 1; index++)
            {
                SqlGeography geoInternLine = SqlGeography.STLineFromText(
                    this.GetLineText(route[index], route[index + 1]),
                    Srid);

                // These are all segments of one "airway" (aka flightplanentry)
                List<Segment> segmentList = new List<Segment>();

                foreach (IArea area in areaList)
                {

                    if (area.Geo.STIntersects(geoInternLine))
                    {
                        // Can return null (point contacts only, or a null argument) or an empty
                        // list, both of which are skipped.
                        var newSegment = this.GetSegmentsFromIntersection(
                            area,
                            geoInternLine);

                        if (newSegment != null && newSegment.Any())
                        {
                            segmentList.AddRange(newSegment);
                        }
                    }
                }

                InternList lineSegment = new InternList(route[index]);

                for (int i = 0; i < segmentList.Count(); i++)
                {
                    // GetSegment yields null when a line string parses to no vertices.
                    if (segmentList[i] == null)
                    {
                        continue;
                    }

                    // Orients each piece along the direction of travel, so Start is the entry and
                    // End the exit. Pieces whose ends are equally far from the leg start are
                    // swapped as well.
                    if (this.Distance(segmentList[i].Start, route[index]) >= this.Distance(segmentList[i].End, route[index]))
                    {
                        segmentList[i].SwapStartEnd();
                    }

                    lineSegment.AddEntry(segmentList[i].Start);
                    lineSegment.AddExit(segmentList[i].End);
                }

                listOfLineSegments.Add(lineSegment);
            }

            return listOfLineSegments;
        }

        /// <summary>
        /// Turns the merged points into output Points. FromArea is copied from the previous output
        /// point's ToArea, and ToArea is chosen from the point's InAreas, Enters and Exits. The
        /// last point gets no area assignment, so its ToArea stays empty. DistanceAccumulated is
        /// the running path length.
        /// </summary>
        private IList<IPoint> CreateResultList(List<InternPoint> finalList)
        {
            List<IPoint> result = new List<IPoint>();

            if (finalList == null || !finalList.Any())
            {
                return result;
            }

            for (int index = 0; index < finalList.Count(); index++)
            {
                var InternPoint = finalList[index];

                Point newPoint = new Point(InternPoint.point);
                newPoint.FromArea = new AreaInfo();
                newPoint.ToArea = new AreaInfo();

                // The first point starts outside any area, and later points inherit FromArea from
                // the last kept output point, not from the last input point.
                if (result.Any())
                {
                    newPoint.FromArea = result.Last().ToArea;
                }

                if (index < finalList.Count - 1)
                {
                    foreach (AreaInfo area in finalList[index].InAreas)
                    {
                        // Coming from outside: every area this point is in must be entered here,
                        // otherwise an exception is thrown. If two areas are entered at once, the
                        // one with the longer stretch ahead wins.
                        if (this.IsAreaEmpty(newPoint.FromArea))
                        {
                            if (finalList[index].Enters.Contains(area))
                            {
                                if (newPoint.ToArea.Name != "" || newPoint.ToArea.Code != "")
                                {
                                    newPoint.ToArea = this.BattleForLongestStretch(area, new AreaInfo(newPoint.ToArea), finalList, index);
                                }
                                else
                                {
                                    newPoint.ToArea = area;
                                }
                            }
                            else
                            {
                                throw GeoToolsException.GeoToolsException_IntersectionError_Eigenfunctioncollapse();
                            }
                        }
                        else if (newPoint.FromArea.Equals(area))
                        {
                            if (!finalList[index].Exits.Contains(area))
                            {
                                if (!finalList[index].Enters.Contains(newPoint.ToArea))
                                {
                                    newPoint.ToArea = area;
                                }
                            }
                        }
                        else
                        {
                            if (this.IsAreaEmpty(newPoint.ToArea))
                            {
                                if (!finalList[index].Exits.Contains(area))
                                {
                                    newPoint.ToArea = area;
                                }
                            }
                            else
                            {
                                // A newly entered area takes precedence over the area being
                                // continued, and two newly entered areas are settled by
                                // BattleForLongestStretch.
                                if (newPoint.ToArea.Equals(newPoint.FromArea))
                                {
                                    if (finalList[index].Enters.Contains(area))
                                    {
                                        newPoint.ToArea = area;
                                    }
                                }
                                else
                                {
                                    if (finalList[index].Enters.Contains(area))
                                    {
                                        newPoint.ToArea = this.BattleForLongestStretch(area, new AreaInfo(newPoint.ToArea), finalList, index);
                                    }
                                }
                            }
                        }
                    }
                }

                // Route points are always kept. Intersection points are kept only where the area
                // actually changes, so entries and exits that cancel out vanish from the result.
                if (newPoint.Type != PointType.Intersectionpoint || !newPoint.FromArea.Equals(newPoint.ToArea))
                {
                    if (result.Any())
                    {
                        // Adds the hop from the last kept point. With kept points at 0 and then 12
                        // units, a new point 5 units further gets 17.
                        newPoint.DistanceAccumulated = result.Last().DistanceAccumulated + this.Distance(result.Last(), newPoint);
                    }
                    else
                    {
                        newPoint.DistanceAccumulated = 0;
                    }

                    result.Add(newPoint);
                }
            }

            return result;
        }

        /// <summary>
        /// A single forward pass: each point inherits every area of the previous point that is not
        /// exited there. Because index-1 has already been updated, membership carries across any
        /// number of points. For example, entering X at P0 gives P1 {X}, then P2 {X}; if P2 exits
        /// X, P3 does not get it.
        /// </summary>
        private void PropagateInAreaInformation(List<InternPoint> finalList)
        {
            if (finalList == null || !finalList.Any())
            {
                return;
            }

            // propagate all inareas
            for (int index = 1; index < finalList.Count(); index++)
            {
                for (int i = 0; i < finalList[index - 1].InAreas.Count(); i++)
                {
                    var area = finalList[index - 1].InAreas.ElementAt(i);

                    if (!finalList[index - 1].Exits.Contains(area))
                    {
                        finalList[index].InAreas.Add(area);
                    }
                }
            }
        }

        /// <summary>
        /// When a route vertex lies inside an area, one leg exits the area at the vertex and the
        /// next leg re-enters it there. GetFinalList merges both into one point. Removing the
        /// matching pair leaves the area in InAreas with no exit, so propagation treats the area as
        /// continuous.
        /// </summary>
        private void AdjustEntryExit(List<InternPoint> finalList)
        {
            if (finalList == null || !finalList.Any())
            {
                return;
            }

            // remove all inareas that are exits and entry at the same time 
            for (int index = 0; index < finalList.Count(); index++)
            {
                for (int i = 0; i < finalList[index].InAreas.Count(); i++)
                {
                    var area = finalList[index].InAreas.ElementAt(i);

                    // Removes one entry and one exit per pass until one side no longer holds the
                    // area, so only surplus entries or exits remain.
                    while (finalList[index].Exits.Contains(area) && finalList[index].Enters.Contains(area))
                    {
                        finalList[index].Exits.Remove(area);
                        finalList[index].Enters.Remove(area);
                    }
                }
            }
        }


        /// <summary>
        /// Concatenates, per leg, the route point followed by that leg's entry and exit points,
        /// then adds the final route point after the last leg. Points closer than delta to the
        /// previously added point are merged into it, and their entries and exits are combined.
        /// </summary>
        private List<InternPoint> GetFinalList(
            IList<IPoint> route,
            List<InternList> listOfLineSegments)
        {
            List<InternPoint> finalList = new List<InternPoint>();

            for (int index = 0; index < route.Count - 1; index++)
            {
                // add first route point including conains
                InternPoint startPoint = new InternPoint(route[index]);
                startPoint.point.FromArea = new AreaInfo();
                startPoint.point.ToArea = new AreaInfo();
                startPoint.point.Type = PointType.Routepoint;

                if (finalList.Any())
                {
                    // When the previous leg ended on an intersection point at this route vertex,
                    // the route point replaces it and inherits its entries and exits, so the
                    // vertex appears once with the area changes intact.
                    if (finalList.Last().point.Type == PointType.Intersectionpoint
                        && this.Distance(finalList.Last().point, route[index]) < delta)
                    {
                        // this route point is the same as the last intersection point -> hence merge
                        // basically:
                        // if the last point was an intersection it has entered or exited an area - do not forget this needs to be added here too
                        foreach (var entryArea in finalList.Last().Enters)
                        {
                            startPoint.Enters.Add(entryArea);
                            startPoint.InAreas.Add(entryArea);
                        }

                        foreach (var exitArea in finalList.Last().Exits)
                        {
                            startPoint.Exits.Add(exitArea);
                            startPoint.InAreas.Add(exitArea);
                        }

                        finalList.RemoveAt(finalList.Count() - 1);
                    }
                }

                finalList.Add(startPoint);

                for (int i = 0; i < listOfLineSegments[index].points.Count(); i++)
                {
                    var address = listOfLineSegments[index].points[i];

                    // Compared with whatever was added last, whether a route point or an earlier
                    // intersection point, so a piece starting exactly at the leg start is folded
                    // into the route point.
                    if (this.Distance(address.point, finalList.Last().point) < delta)
                    {
                        // this point is nearly the same as the last point added - hence merge
                        foreach (var enter in address.Enters)
                        {
                            finalList.Last().Enters.Add(enter);
                            finalList.Last().InAreas.Add(enter);
                        }

                        foreach (var exit in address.Exits)
                        {
                            finalList.Last().Exits.Add(exit);
                            finalList.Last().InAreas.Add(exit);
                        }

                        continue;
                    }
                    else
                    {
                        finalList.Add(address);
                    }
                }

                // Only the last leg adds its end vertex; earlier end vertices arrive as the next
                // leg's start point.
                if (index == route.Count - 2)
                {
                    // add last point
                    InternPoint endPoint = new InternPoint(route[index + 1]);
                    endPoint.point.Type = PointType.Routepoint;

                    if (finalList.Count > 0)
                    {
                        if (finalList.Last().point.Type == PointType.Intersectionpoint
                            && this.Distance(finalList.Last().point, route[index + 1]) < delta)
                        {
                            // this route point is the same as the last intersection point

                            foreach (var entryArea in finalList.Last().Enters)
                            {
                                endPoint.Enters.Add(entryArea);
                                endPoint.InAreas.Add(entryArea);
                            }

                            foreach (var exitArea in finalList.Last().Exits)
                            {
                                endPoint.Exits.Add(exitArea);
                                endPoint.InAreas.Add(exitArea);
                            }

                            finalList.RemoveAt(finalList.Count() - 1);
                        }
                    }

                    finalList.Add(endPoint);
                }
            }

            return finalList;
        }

        /// <summary>
        /// Converts one area's intersection with a two-point leg into oriented-free segments by
        /// geometry type. Point results mean the leg only touches the boundary and are dropped.
        /// Line strings give one segment, and multi-line strings give one segment per piece.
        /// Geometry collections are split and handled element by element. Any other type throws.
        /// </summary>
        private List<Segment> GetSegmentsFromIntersection(IArea area, SqlGeography sqlGeoLine)
        {
            if (area == null || area.Geo == null || sqlGeoLine == null)
            {
                return null;
            }

            SqlGeography interGeo = area.Geo.STIntersection(sqlGeoLine);

            SqlString point = new SqlString("POINT");
            SqlString linestring = new SqlString("LINESTRING");
            SqlString mlinestring = new SqlString("MULTILINESTRING");
            SqlString multiPoint = new SqlString("MULTIPOINT");
            SqlString geometrycollection = new SqlString("GEOMETRYCOLLECTION");

            List<Segment> segmentList = new List<Segment>();

            if (interGeo.STGeometryType() == point)
            {
                // Ignore points
                return null;
            }
            else if (interGeo.STGeometryType() == multiPoint)
            {
                // Ignore points
                return null;
            }
            else if (interGeo.STGeometryType() == linestring)
            {
                // A leg has two vertices, so its part inside an area is expected to be a
                // two-vertex line; GetSegment throws on more.
                Segment seg = this.GetSegment(interGeo.ToString(), area.Info);
                segmentList.Add(seg);
            }
            else if (interGeo.STGeometryType() == mlinestring)
            {
                var mlPointsInArea = this.GetSegments(interGeo.ToString(), area.Info);
                for (int i = 0; i < mlPointsInArea.Count(); i++)
                {
                    segmentList.Add(mlPointsInArea[i]);
                }
            }
            else if (interGeo.STGeometryType() == geometrycollection)
            {
                var numberOfGeoCollectionElements = interGeo.STNumGeometries();

                if (numberOfGeoCollectionElements > 0)
                {
                    // STGeometryN counts from 1. Each element is intersected with the area again
                    // in the recursive call, which gives the element's part inside the area, and
                    // is then dispatched by its own type.
                    for (int i = 1; i <= numberOfGeoCollectionElements; i++)
                    {
                        SqlGeography geoElem = interGeo.STGeometryN(i);

                        var elementSegments = this.GetSegmentsFromIntersection(area, geoElem);

                        if (elementSegments != null)
                        {
                            segmentList.AddRange(elementSegments);
                        }
                    }
                }
            }
            else
            {
                SqlString type = interGeo.STGeometryType();
                throw GeoToolsException.GeoToolsException_IntersectionError_Geometry(type.ToString());
            }

            return segmentList;
        }

        /// <summary>
        /// Builds a short diagonal line delta wide around a WKT point and parses it into a segment.
        /// For example, POINT (10 50) gives LINESTRING(9.999 49.999, 10.001 50.001), with longitude
        /// written first as WKT requires.
        /// </summary>
        private Segment GetLineFromPoint(string text, IAreaInfo info)
        {
            Tuple<double, double> latLon = this.GetLatLonFromPointString(text.Trim());

            string buffer = "LINESTRING(";

            buffer = buffer + (latLon.Item2 - delta).ToString(CultureInfo.InvariantCulture) + " " + (latLon.Item1 - delta).ToString(CultureInfo.InvariantCulture);
            buffer = buffer + ", ";
            buffer = buffer + (latLon.Item2 + delta).ToString(CultureInfo.InvariantCulture) + " " + (latLon.Item1 + delta).ToString(CultureInfo.InvariantCulture);

            buffer = buffer + ")";

            var pointsInArea = this.GetLinePoints(buffer, info);

            if (pointsInArea.Count > 2)
            {
                GeoToolsException.GeoToolsException_IntersectionError_LineError(pointsInArea.Count());
            }
            else if (pointsInArea.Count == 0)
            {
                return null;
            }

            return new Segment(pointsInArea[0], pointsInArea[1]);
        }

        /// <summary>
        /// Returns (lat, lon) from a WKT point, whose text gives longitude first. For example,
        /// "POINT (8.5 47.4)" is stripped to "8.5 47.4", split at the first space, and returned as
        /// (47.4, 8.5).
        /// </summary>
        private Tuple<double, double> GetLatLonFromPointString(string pointString)
        {
            string text = pointString.Trim();

            if (!text.StartsWith("POINT") || !(text.IndexOf(" ", StringComparison.Ordinal) > 0))
            {
                GeoToolsException.GeoToolsException_IntersectionError_PointError();
            }

            text = text.Replace("POINT", "");
            text = text.Replace("(", "");
            text = text.Replace(")", "");
            text = text.Replace(")", "").Trim();

            if (!(text.IndexOf(" ", StringComparison.Ordinal) > 0))
            {
                GeoToolsException.GeoToolsException_IntersectionError_PointError();
            }

            string lon = text.Substring(0, text.IndexOf(" ", StringComparison.Ordinal)).Trim();
            // double.TryParse without a culture uses the current culture, so both comma and period
            // are rewritten to that culture's decimal separator before parsing.
            lon = lon.Replace(",", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
            lon = lon.Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);

            string lat = text.Substring(text.IndexOf(" ", StringComparison.Ordinal)).Trim();
            lat = lat.Replace(",", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
            lat = lat.Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);

            double dlat = 0;
            double dlon = 0;

            if (!double.TryParse(lat, out dlat) || !double.TryParse(lon, out dlon))
            {
                GeoToolsException.GeoToolsException_IntersectionError_PointError();
            }

            return new Tuple<double, double>(dlat, dlon);
        }

        /// <summary>
        /// Walks forward from startindex and adds each hop's length to a and to b until the point
        /// where that area is exited; an area never exited runs to the end of the list. The longer
        /// stretch wins if it is ahead by more than delta, and otherwise a wins. For example, if a
        /// exits after 5 units and b after 3, a is returned.
        /// </summary>
        private AreaInfo BattleForLongestStretch(AreaInfo a, AreaInfo b, List<InternPoint> list, int startindex)
        {
            double aLength = 0;
            double bLength = 0;

            bool aArrived = false;
            bool bArrived = false;

            for (int index = startindex + 1; index < list.Count(); index++)
            {
                if (!aArrived)
                {
                    aLength += this.Distance(list[index - 1].point, list[index].point);
                }

                if (!bArrived)
                {
                    bLength += this.Distance(list[index - 1].point, list[index].point);
                }

                if (list[index].Exits.Contains(a))
                {
                    aArrived = true;
                }

                if (list[index].Exits.Contains(b))
                {
                    bArrived = true;
                }

                if (aArrived && bArrived)
                {
                    break;
                }
            }

            if (aLength > bLength + delta)
            {
                return a;
            }
            else if (bLength > aLength + delta)
            {
                return b;
            }
            else
            {
                return a;
            }
        }

        /// <summary>
        /// Checks if the Area is empty.
        /// In geo methods use STIsEmpty(), for this class we consider names and codes.
        /// </summary>
        /// <param name="a">The Area to check.</param>
        /// <returns>True if the area has no content.</returns>
        private bool IsAreaEmpty(IAreaInfo a)
        {
            return a.Code.Equals("") && a.Name.Equals("");
        }

        /// <summary>
        /// All lengths, thresholds and tolerances in this class are in the units this returns:
        /// spherical great-circle distance from the coordinates library with a fixed constant as
        /// its third argument.
        /// </summary>
        public double Distance(IPoint A, IPoint B)
        {
            Position one = new Position();
            one.Latitude = A.Lat;
            one.Longitude = A.Lon;

            Position two = new Position();
            two.Latitude = B.Lat;
            two.Longitude = B.Lon;

            return GreatCircleDistance.CalculateSpherical(one, two, 3440.0647948164146);
        }

        /// <summary>
        /// Writes vertices as "lon lat" in invariant culture and drops the trailing comma. For
        /// example, points (lat 50, lon 8) and (lat 51, lon 9) become "LINESTRING( 8 50,9 51 )".
        /// </summary>
        private SqlChars GetLineText(IList<IPoint> route)
        {
            StringBuilder buffer = new StringBuilder();

            buffer.Append("LINESTRING( ");

            foreach (var item in route)
            {
                buffer.AppendFormat("{0} {1},", item.Lon.ToString(CultureInfo.InvariantCulture).Replace(",", "."), item.Lat.ToString(CultureInfo.InvariantCulture).Replace(",", "."));
            }

            buffer.Remove(buffer.Length - 1, 1);
            buffer.Append(" )");

            return new SqlChars(buffer.ToString());
        }

        /// <summary>
        /// Two-vertex form used for a single leg in GetLineSegments.
        /// </summary>
        private SqlChars GetLineText(IPoint from, IPoint to)
        {
            StringBuilder buffer = new StringBuilder();

            buffer.Append("LINESTRING( ");

            buffer.AppendFormat("{0} {1}, ", from.Lon.ToString(CultureInfo.InvariantCulture).Replace(",", "."), from.Lat.ToString(CultureInfo.InvariantCulture).Replace(",", "."));
            buffer.AppendFormat("{0} {1}", to.Lon.ToString(CultureInfo.InvariantCulture).Replace(",", "."), to.Lat.ToString(CultureInfo.InvariantCulture).Replace(",", "."));

            buffer.Append(" )");

            return new SqlChars(buffer.ToString());
        }

        /// <summary>
        /// Parses WKT point text the same way GetLinePoints parses lines. Substring(5) skips
        /// "POINT", and each comma-separated "lon lat" pair becomes a Point whose ToArea is info.
        /// </summary>
        private List<IPoint> GetPoints(string text, IAreaInfo info)
        {
            List<IPoint> result = new List<IPoint>();

            string toParse = text;

            if (toParse.StartsWith("POINT"))
            {
                string[] pointList = toParse.Substring(5).Trim(new char[] { '(', ')', ' ' }).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                for (int i = 0; i < pointList.Length; i++)
                {
                    string[] lonlat = pointList[i].Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                    if (lonlat.Length != 2)
                    {
                        throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidLineFormat();
                    }
                    else
                    {
                        Point newPoint = new Point();

                        double lat = 0;
                        double lon = 0;

                        if (!double.TryParse(lonlat[0], NumberStyles.Any, new CultureInfo("en-US"), out lon))
                        {
                            throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidLineFormat();
                        }

                        if (!double.TryParse(lonlat[1], NumberStyles.Any, new CultureInfo("en-US"), out lat))
                        {
                            throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidLineFormat();
                        }

                        newPoint.Lat = lat;
                        newPoint.Lon = lon;
                        newPoint.ToArea = info;

                        result.Add(newPoint);
                    }
                }
            }
            else
            {
                throw GeoToolsException.GeoToolsException_SqlCharsError_NotLinestring();
            }

            return result;
        }

        /// <summary>
        /// Parses the WKT a line geography's ToString produces, such as "LINESTRING (8 50, 9 51)".
        /// Substring(10) skips the keyword, the parentheses are trimmed, and each pair is read as
        /// longitude then latitude in en-US format. Every point gets info as its ToArea. A vertex
        /// with more or fewer than two numbers, such as one carrying Z or M values, throws.
        /// </summary>
        private List<IPoint> GetLinePoints(string text, IAreaInfo info)
        {
            List<IPoint> result = new List<IPoint>();

            string toParse = text;

            if (toParse.StartsWith("LINESTRING"))
            {
                string[] pointList = toParse.Substring(10).Trim(new char[] { '(', ')', ' ' }).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                for (int i = 0; i < pointList.Length; i++)
                {
                    string[] lonlat = pointList[i].Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                    if (lonlat.Length != 2)
                    {
                        throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidLineFormat();
                    }
                    else
                    {
                        Point newPoint = new Point();

                        double lat = 0;
                        double lon = 0;

                        if (!double.TryParse(lonlat[0], NumberStyles.Any, new CultureInfo("en-US"), out lon))
                        {
                            throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidLineFormat();
                        }

                        if (!double.TryParse(lonlat[1], NumberStyles.Any, new CultureInfo("en-US"), out lat))
                        {
                            throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidLineFormat();
                        }

                        newPoint.Lat = lat;
                        newPoint.Lon = lon;
                        newPoint.ToArea = info;

                        result.Add(newPoint);
                    }
                }
            }
            else
            {
                throw GeoToolsException.GeoToolsException_SqlCharsError_NotLinestring();
            }

            return result;
        }

        /// <summary>
        /// A line with no vertices yields null, and one with more than two throws, so callers get
        /// either null or a two-point segment.
        /// </summary>
        private Segment GetSegment(string text, IAreaInfo info)
        {
            var pointsInArea = this.GetLinePoints(text, info);
            if (pointsInArea.Count > 2)
            {
                throw GeoToolsException.GeoToolsException_IntersectionError_LineError(pointsInArea.Count());
            }
            else if (pointsInArea.Count == 0)
            {
                return null;
            }
            return new Segment(pointsInArea[0], pointsInArea[1]);
        }

        /// <summary>
        /// Substring(15) skips "MULTILINESTRING", and splitting on parentheses yields each line
        /// string plus the ", " separators between them. For "MULTILINESTRING ((8 50, 9 51), (10
        /// 52, 11 53))" the parts are "8 50, 9 51", ", " and "10 52, 11 53".
        /// </summary>
        private List<List<IPoint>> GetPointsFromMultiLineString(string text, IAreaInfo info)
        {
            List<List<IPoint>> result = new List<List<IPoint>>();

            if (text.StartsWith("MULTILINESTRING"))
            {
                string[] linestringList = text.Substring(15).Trim(new char[] { '(', ')', ' ' }).Split(new char[] { '(', ')' }, StringSplitOptions.RemoveEmptyEntries);

                for (int i = 0; i < linestringList.Length; i++)
                {
                    List<IPoint> localResult = new List<IPoint>();

                    string[] pointList = linestringList[i].Trim(new char[] { ' ' }).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

                    for (int j = 0; j < pointList.Length; j++)
                    {
                        string[] lonlat = pointList[j].Trim(new char[] { ' ' }).Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                        if (lonlat.Length != 2)
                        {
                            throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidMLineFormat();
                        }
                        else
                        {
                            Point newPoint = new Point();

                            double lat = 0;
                            double lon = 0;

                            if (!double.TryParse(lonlat[0], NumberStyles.Any, new CultureInfo("en-US"), out lon))
                            {
                                throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidMLineFormat();
                            }

                            if (!double.TryParse(lonlat[1], NumberStyles.Any, new CultureInfo("en-US"), out lat))
                            {
                                throw GeoToolsException.GeoToolsException_SqlCharsError_InvalidMLineFormat();
                            }

                            newPoint.Lat = lat;
                            newPoint.Lon = lon;
                            newPoint.ToArea = info;

                            localResult.Add(newPoint);
                        }
                    }

                    // Separator parts such as ", " parse to no points and are dropped here, so
                    // only real line strings reach the result.
                    if (localResult.Count > 0)
                    {
                        result.Add(localResult);
                    }
                }
            }
            else
            {
                throw GeoToolsException.GeoToolsException_SqlCharsError_NotMLinestring();
            }

            return result;
        }

        /// <summary>
        /// Each piece of the multi-line string must have exactly two vertices, matching a piece of
        /// a two-point leg; any other count throws.
        /// </summary>
        private List<Segment> GetSegments(string text, IAreaInfo info)
        {
            List<List<IPoint>> areaPoints = this.GetPointsFromMultiLineString(text, info);
            List<Segment> result = new List<Segment>(areaPoints.Count);

            foreach (var segmentPoints in areaPoints)
            {
                if (segmentPoints.Count == 2)
                {
                    result.Add(new Segment(segmentPoints[0], segmentPoints[1]));
                }
                else
                {
                    throw GeoToolsException.GeoToolsException_Segment_InvalidNumberOfPoints();
                }
            }

            return result;
        }
    }
}
