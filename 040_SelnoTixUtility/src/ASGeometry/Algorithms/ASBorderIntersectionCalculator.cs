/*
 * Finds where a single segment or a multi-leg path crosses area borders; subclasses supply how a
 * point is placed in an area and how a segment's crossings are found. The path method first sums
 * the leg lengths, then walks the points. For each leg whose end points lie in different areas it
 * asks locateIntersections for crossings, groups and orders them in buildIntersectionMap, and
 * records one border point per cumulative distance. All results go into one dictionary keyed by
 * distance from the path start, which can also hold the path points themselves, and areas are
 * compared by reference throughout.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using SelnoTix.Utility.ASGeometry.Algorithms.Intersection_Algorithms;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Utility.ASGeometry.Algorithms
{
  public abstract class ASBorderIntersectionCalculator<T> where T : class
  {
    /// <summary>
    /// Scale for rounding cumulative distances to six decimal places in buildIntersectionMap, so
    /// crossings that differ only by floating-point noise share one dictionary key.
    /// </summary>
    double s_Precision = 1e+06;

    #region abstract methods

    /// <summary>
    /// Returns the area containing the point; a null result makes the path method emit an
    /// ASNoAreaPoint for an inner point.
    /// </summary>
    protected abstract T locateArea(ASPoint point);

    /// <summary>
    /// Each tuple holds a value that buildIntersectionMap multiplies by the segment length, so it
    /// is read as the fraction along the segment, then the crossing position, then the areas
    /// meeting there, of which at least one is needed since the first is read.
    /// </summary>
    protected abstract List<Tuple<double, ASPosition, IEnumerable<T>>>
        locateIntersections(ASSegment segment, double fTolerance);

    #endregion

    #region constructors

    protected ASBorderIntersectionCalculator()
    {
    }

    #endregion


    #region public methods

    /// <summary>
    /// Passes the segment straight to locateIntersections and reports whether any crossing came
    /// back; the list is returned as produced, without grouping or rounding.
    /// </summary>
    public virtual bool TryCalculateBorderIntersection(ASSegment segment,
        out List<Tuple<double, ASPosition, IEnumerable<T>>> borderIntersectionSequence, double fTolerance = 0.001)
    {
      borderIntersectionSequence = locateIntersections(segment, fTolerance);

      return borderIntersectionSequence.Count > 0;
    }

    /// <summary>
    /// Returns true when the dictionary holds any entry; an empty path gives false, and without
    /// bIncludePathPoints so does a path whose points all lie in one area.
    /// </summary>
    public virtual bool TryCalculateBorderIntersection(IList<IPathPoint> path,
        out Dictionary<double, IRelativePathPoint> calculatedPointList, bool bIncludePathPoints = false, double fTolerance = 0.001)
    {
      IPathPoint prevPathPoint = null;
      // Null because T is a class; it is only the hint for the first point's search and is
      // replaced by that point's area before any leg is compared.
      var prevArea = default(T);
      calculatedPointList = new Dictionary<double, IRelativePathPoint>();
      double overallPathDistance = 0.0;

      // First pass: total path length as the sum of leg distances, later used to turn distances
      // into ratios along the whole path.
      foreach (var pathPt in path)
      {
        if (prevPathPoint != null)
          overallPathDistance += prevPathPoint.Position.CalcDistanceTo(pathPt.Position, true);

        prevPathPoint = pathPt;
      }

      // Reset so the second pass treats the first point as having no leg before it.
      prevPathPoint = null;

      double currLegDistance = 0.0;
      int ptIndex = 0;

      //iterate all path points from start till the end
      //a is the start waypoint
      foreach (var currPathPt in path)
      {
        //special case: first path point. does not intersect anything before
        var ftCurrPoint = locateArea(new ASPoint(currPathPt.Position), prevArea);

        //check whether next waypoint is in the containing area 
        if (prevPathPoint != null)
        {
          // Reference comparison: a leg whose end points lie in the same area is not searched, so
          // a leg that leaves and re-enters one area records no crossing.
          if (ftCurrPoint != prevArea)
          {
            var currSegment = new ASSegment(prevPathPoint.Position, currPathPt.Position);
            List<Tuple<double, ASPosition, IEnumerable<T>>> sortedSegmentIntersections = locateIntersections(currSegment, fTolerance);

            // Keys of the returned map are cumulative distances from the path start, inserted in
            // ascending order, and each value's first item is that same distance.
            var sortedSegmentIntersectionsPerPoint = buildIntersectionMap(sortedSegmentIntersections, prevArea, ftCurrPoint,
                currLegDistance, currSegment);

            // Tracks the area entered at the previous crossing on this leg so crossings chain:
            // with prevArea A and crossings listing [A, B] then [B, C], the areas entered are B,
            // then C.
            var finalPrevArea = prevArea;
            foreach (var intersection in sortedSegmentIntersectionsPerPoint)
            {
              ISphericalCoordinate pos;

              // Two-dimensional positions are read as SpherePos2D, all others as SpherePos3D.
              if (intersection.Value.Item2 is ASPosition2D)
              {
                pos = intersection.Value.Item2.SpherePos2D;
              }
              else
              {
                pos = intersection.Value.Item2.SpherePos3D;
              }

              //check if there has been another intersection area 
              //which can be taken in addition to the current area
              var finalCurrArea = identifyNextArea(finalPrevArea, intersection.Value.Item3);

              // A key can already exist when the previous leg ended at the same rounded distance
              // or a path point was stored there; a path point at that key is replaced by a border
              // point, while an existing border point is handed the new position and areas.
              if (calculatedPointList.ContainsKey(intersection.Key))
              {
                //create a union between the already existing areas and the new ones
                //as we want all areas found in both to be reported to the meber.

                //since an ASBorderintersectionpoint has been added for the current 
                //intersection point we will need to enhance this item by merging the payloads
                //and all other meta information.
                if (calculatedPointList[intersection.Key] is ASBorderIntersectionPoint<T>)
                  (calculatedPointList[intersection.Key] as ASBorderIntersectionPoint<T>)?.MergeIntersectionPoint(pos, intersection.Value.Item3);
                else
                  calculatedPointList[intersection.Key] = new ASBorderIntersectionPoint<T>(intersection.Value.Item1 / overallPathDistance, overallPathDistance, pos, finalCurrArea, finalPrevArea, intersection.Value.Item3, null);
              }
              else
              {
                // The relative position is the cumulative distance over the total path length,
                // e.g. 250 of 1000 gives 0.25.
                calculatedPointList.Add(intersection.Key, new ASBorderIntersectionPoint<T>(
                    intersection.Value.Item1 / overallPathDistance, overallPathDistance, pos, finalCurrArea, finalPrevArea, intersection.Value.Item3, null));
              }

              finalPrevArea = finalCurrArea;
            }
          }

          // Added only after the crossings, so buildIntersectionMap measures this leg's crossings
          // from the distance at the leg's start.
          currLegDistance += prevPathPoint.Position.CalcDistanceTo(currPathPt.Position, true);

        }


        IRelativePathPoint item;

        // The index test comes first, so a one-point path yields an ASFirstPathPoint; first and
        // last points take the total length instead of a ratio.
        if (ptIndex == 0)
        {
          item = new ASFirstPathPoint<T>(overallPathDistance, currPathPt, ftCurrPoint);
        }
        else if (ptIndex == path.Count - 1)
        {
          item = new ASLastPathPoint<T>(overallPathDistance, currPathPt, ftCurrPoint);
        }
        else
        {
          // Inner points in no area become ASNoAreaPoint, others ASWayPoint, both with their
          // distance ratio along the whole path.
          if (ftCurrPoint == null)
          {
            item = new ASNoAreaPoint(currLegDistance / overallPathDistance, overallPathDistance, currPathPt);
          }
          else
          {
            item = new ASWayPoint<T>(currLegDistance / overallPathDistance, overallPathDistance, currPathPt, ftCurrPoint);
          }
        }

        // Path points use the unrounded cumulative distance as key and never overwrite a crossing
        // already stored under it.
        if (bIncludePathPoints)
        {
          if (!calculatedPointList.ContainsKey(currLegDistance))
          {
            calculatedPointList.Add(currLegDistance, item);
          }
        }

        // This area is both the comparison for the next leg and the hint passed to locateArea for
        // the next point.
        prevArea = ftCurrPoint;
        prevPathPoint = currPathPt;
        ptIndex++;
      }

      return calculatedPointList.Count > 0;
    }

    #endregion

    #region helper methods
    /// <summary>
    /// builds a sorted intersection map which accumulates the 
    /// found areas wrapped to a overall leg length of the path
    /// </summary>
    protected virtual Dictionary<double, Tuple<double, ASPosition, IEnumerable<T>>>
        buildIntersectionMap(List<Tuple<double, ASPosition, IEnumerable<T>>> segmentIntersectionList, T prevArea, T currArea, double currDist, ASSegment segment)
    {
      // Groups crossings by their exact fraction along the segment; within a group, entries whose
      // first area is prevArea go to the front, those whose first area is currArea to the back,
      // others between. The last branch inserts at index 1, or at 0 when the single entry so far
      // starts with currArea.
      Dictionary<double, List<Tuple<double, ASPosition, IEnumerable<T>>>> map = new Dictionary<double, List<Tuple<double, ASPosition, IEnumerable<T>>>>();
      foreach (var item in segmentIntersectionList)
      {
        if (!map.ContainsKey(item.Item1))
        {
          map.Add(item.Item1, new List<Tuple<double, ASPosition, IEnumerable<T>>>());
          map[item.Item1].Add(item);
        }
        else
        {
          // First() throws InvalidOperationException on an empty area list, so every crossing
          // needs at least one area.
          if (item.Item3.First() == prevArea)
          {
            //recommend prev.area with the most priority - push it to the beginning
            map[item.Item1].Insert(0, item);
          }
          else if (item.Item3.First() == currArea || (map[item.Item1].Count < 2 && map[item.Item1].Last().Item3.First() != currArea))
          {
            map[item.Item1].Add(item);
          }
          else
          {
            map[item.Item1].Insert(Math.Min(1, map[item.Item1].Count - 1), item);
          }
        }
      }

      //now unify the areas and coordinates of all those points
      //sharing the same intersecton point with each other.
      List<Tuple<double, ASPosition, IEnumerable<T>>> mergedAreaMap = new List<Tuple<double, ASPosition, IEnumerable<T>>>();
      // A group's area lists are concatenated in group order, keeping duplicates, and the group
      // takes the position of its first entry.
      foreach (var dualPointIntersectionsList in map)
      {
        List<T> areas = new List<T>();
        foreach (var pntIntersection in dualPointIntersectionsList.Value)
        {
          areas.AddRange(pntIntersection.Item3);
        }

        // The fraction becomes distance from the path start, rounded to six decimals: with
        // currDist 100, fraction 0.25 and a segment of length 40 the key is 110.
        double overallLen = Math.Round((currDist + (dualPointIntersectionsList.Key * segment.Length)) * s_Precision) /
            s_Precision;
        mergedAreaMap.Add(new Tuple<double, ASPosition, IEnumerable<T>>(overallLen,
            dualPointIntersectionsList.Value.First().Item2, areas));
      }

      //since we may have created intersection points with the same wrapped leg length, filter such points as well
      var tmpMergedAreaMap = new Dictionary<double, Tuple<double, ASPosition, IEnumerable<T>>>();
      // Distinct fractions can round to the same distance; such entries are merged in ascending
      // order, averaging their positions and uniting their areas.
      foreach (var item in mergedAreaMap.OrderBy(i => i.Item1))
      {
        if (!tmpMergedAreaMap.ContainsKey(item.Item1))
        {
          tmpMergedAreaMap.Add(item.Item1, item);
        }
        else
        {
          var mergedMathPos = mergePositions(item.Item2, tmpMergedAreaMap[item.Item1].Item2);
          var mergedAreas = mergeAreas(item.Item3, tmpMergedAreaMap[item.Item1].Item3);
          tmpMergedAreaMap[item.Item1] = new Tuple<double, ASPosition, IEnumerable<T>>(item.Item1, mergedMathPos,
              mergedAreas);
        }
      }


      return tmpMergedAreaMap;
    }

    /// <summary>
    /// Union without duplicates; a HashSet's enumeration order is not defined, so the priority
    /// order built during grouping does not carry over to merged entries.
    /// </summary>
    protected virtual IEnumerable<T> mergeAreas(IEnumerable<T> enumerable1, IEnumerable<T> enumerable2)
    {
      var tmpHashSet = new HashSet<T>(enumerable1);
      tmpHashSet.UnionWith(enumerable2);
      return tmpHashSet.AsEnumerable();
    }

    /// <summary>
    /// Averages latitude and longitude separately, e.g. latitudes 10 and 12 give 11; the result is
    /// 2D only when both inputs are, otherwise elevation comes from the 3D input or is the mean of
    /// both.
    /// </summary>
    protected virtual ASPosition mergePositions(ASPosition pos1, ASPosition pos2)
    {
      if (pos1 is ASPosition2D)
      {
        var ppos1 = pos1.SpherePos2D;
        if (pos2 is ASPosition2D)
        {
          var ppos2 = pos2.SpherePos2D;
          return new ASPosition2D(new ASSphereCoord2D<double>(
              (ppos1.Lat + ppos2.Lat) / 2, (ppos1.Lon + ppos2.Lon) / 2));
        }
        else
        {
          var ppos2 = pos2.SpherePos3D;
          return new ASPosition3D(new ASPoint(new ASSphereCoord3D<double, double>(
              (ppos1.Lat + ppos2.Lat) / 2, (ppos1.Lon + ppos2.Lon) / 2, ppos2.Elevation)));
        }
      }
      else
      {
        var ppos1 = pos1.SpherePos3D;
        if (pos2 is ASPosition2D)
        {
          var ppos2 = pos2.SpherePos2D;
          return new ASPosition3D(new ASPoint(new ASSphereCoord3D<double, double>(
              (ppos1.Lat + ppos2.Lat) / 2, (ppos1.Lon + ppos2.Lon) / 2, ppos1.Elevation)));
        }
        else
        {
          var ppos2 = pos2.SpherePos3D;
          return new ASPosition3D(new ASPoint(new ASSphereCoord3D<double, double>(
              (ppos1.Lat + ppos2.Lat) / 2, (ppos1.Lon + ppos2.Lon) / 2, (ppos1.Elevation + ppos2.Elevation) / 2)));
        }
      }
    }

    /// <summary>
    /// Returns the first area that is not the same reference as the previous one, e.g. previous A
    /// with [A, B] gives B; if every area is the previous one, or the list is empty, the previous
    /// area is returned.
    /// </summary>
    protected virtual T identifyNextArea(T previousIntermediateArea, IEnumerable<T> intersectingAreas)
    {
      //get the first item which is not the same as the reference area reference
      foreach (var areas in intersectingAreas)
      {
        if (areas != previousIntermediateArea)
          return areas;
      }

      return previousIntermediateArea;
    }

    #region search area helpers
    /// <summary>
    /// Overload that receives the previous point's area as a hint; this version ignores it and
    /// calls the one-argument search.
    /// </summary>
    protected virtual T locateArea(ASPoint point, T lastKnownArea)
    {
      return locateArea(point);
    }
    #endregion
    #endregion
  }

}
