/*
 * Chains several procedure paths into one route and answers queries on it. Paths is the stored
 * list. Points, Any, Count and Identifier all rebuild a flat point list from it on each call,
 * joining consecutive paths that share a boundary point. IsValidIntersectionPoint and
 * GetPathStartingAt read that flat list to decide whether, and from where, another route may join.
 * GetPathStartingAt returns a new multi-part path whose first path is a trimmed copy and whose
 * later paths are the stored objects.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.NavigationDatabase.Entity;

public class ESIDSTARMultiPartPath {
    /// <summary>
    /// Cached concatenation of point identifiers, filled on the first read of Identifier and null
    /// until then.
    /// </summary>
    private string _Identifier;

    public ESIDSTARMultiPartPath() {
        _Identifier = null;
        Paths = new List<ESIDSTARPath>();
    }

    public ESIDSTARMultiPartPath(List<ESIDSTARPath> paths) {
        _Identifier = null;
        Paths = paths;
    }

    public List<ESIDSTARPath> Paths { get; set; }

    /// <summary>
    /// Rebuilt from Paths on every read, so repeated access repeats the whole join; null or empty
    /// paths are skipped.
    /// </summary>
    public List<ESIDSTARPoint> Points {
        get {
            List<ESIDSTARPoint> result = new List<ESIDSTARPoint>();
            foreach (ESIDSTARPath path in Paths) {
                if (path != null && path.Any()) {
                    // When a path begins with the PointId the previous one ended on, its first
                    // point is dropped so the junction appears once. Paths [A,B] and [B,C] give
                    // [A,B,C], while [A,B] and [C,D] give [A,B,C,D].
                    if (result.Any() && path.First().PointId == result.Last().PointId) {
                        result.AddRange(path.Points.GetRange(1, path.Points.Count - 1));  // Adding all except first one
                    } else {
                        result.AddRange(path.Points);
                    }
                }
            }
            return result;
        }
    }

    public void AddPath(ESIDSTARPath path) {
        // Null or empty paths are ignored here, but the constructor and the Paths setter do not
        // filter them.
        if (path == null || !path.Any()) { return; }
        Paths.Add(path);
    }

    /// <summary>
    /// Each sub-path goes through the single-path overload, so its empty paths are dropped; the
    /// path objects are added by reference.
    /// </summary>
    public void AddPath(ESIDSTARMultiPartPath multiPartPath) {
        foreach (ESIDSTARPath path in multiPartPath.Paths) { AddPath(path); }
    }

    /// <summary>
    /// Removes points from inside every stored path at the same start index. count is lowered to
    /// the smallest path length met so far, and a path is touched only while startIndex is below
    /// that count. The amount removed is the smaller of count and the points left after startIndex,
    /// applied from the last path index back to the first.
    /// </summary>
    public void RemoveRange(int startIndex, int count) {
        Dictionary<int, int> pathAndCountsToRemove = new Dictionary<int, int>();
        int i = 0;
        foreach (ESIDSTARPath path in Paths) {
            int c = path.Count();
            if (c < count) { count = c; }
            if (startIndex < count) { pathAndCountsToRemove.Add(i, Math.Min(count, c - startIndex)); }
            i++;
        }
        List<int> indexList = pathAndCountsToRemove.Select(ppi => ppi.Key).ToList();
        indexList.Reverse();
        foreach (int index in indexList) {
            int cnt = pathAndCountsToRemove[index];
            Paths[index].Points.RemoveRange(startIndex, cnt);
        }
    }

    /// <summary>
    /// Reads the stored paths directly, so an empty first path yields null even when later paths
    /// have points.
    /// </summary>
    public IPoint FirstPoint() {
        if (Paths == null || !Paths.Any() || !Paths.First().Points.Any()) { return null; }
        return Paths.First().Points.First();
    }

    /// <summary>
    /// Likewise null when the last stored path is empty.
    /// </summary>
    public IPoint LastPoint() {
        if (Paths == null || !Paths.Any() || !Paths.Last().Points.Any()) { return null; }
        return Paths.Last().Points.Last();
    }

    public bool Any() {
        return Points.Any();
    }

    public int Count() {
        return Points.Count;
    }

    /// <summary>
    /// Whether another route may join at the named point depends on the part types, checked in this
    /// order. Any SID part allows any point, an all-missed-approach route only its last point, any
    /// approach part only its first point, and any STAR part any point. Otherwise the result is
    /// false.
    /// </summary>
    public bool IsValidIntersectionPoint(string intersectionPointIdentifier) {
        if (String.IsNullOrEmpty(intersectionPointIdentifier)) { return false; }
        if (Paths == null || !Paths.Any() || !Points.Any()) { return false; }
        if (Paths.Any(p => p.Part.SIDSTAR == ESIDSTARPart.SIDSTARType.SID)) {
            return Points.Any(p => p.Identifier == intersectionPointIdentifier);
        } else if (Paths.All(p => p.Part.SIDSTAR == ESIDSTARPart.SIDSTARType.MISSEDAPPROACH)) {
            return Points.Last().Identifier == intersectionPointIdentifier;
        } else if (Paths.Any(p => p.Part.SIDSTAR == ESIDSTARPart.SIDSTARType.APPROACH)) {
            return Points.First().Identifier == intersectionPointIdentifier;
        } else if (Paths.Any(p => p.Part.SIDSTAR == ESIDSTARPart.SIDSTARType.STAR)) {
            return Paths.Any() && Points.Any(p => p.Identifier == intersectionPointIdentifier);
        }
        return false;
    }

    /// <summary>
    /// Returns a new multi-part path beginning at the named point, or null when no joined point
    /// carries that identifier.
    /// </summary>
    public ESIDSTARMultiPartPath GetPathStartingAt(string starPointIdentifier, bool allowIntermediateJoin = true) {
        ESIDSTARMultiPartPath returnValue = new ESIDSTARMultiPartPath();
        if (!Points.Any(p => p.Identifier == starPointIdentifier)) { return null; }
        if (allowIntermediateJoin) {
            // With intermediate join, the first stored path containing the point and every path
            // after it are kept; only that first path is trimmed to start at the point.
            List<ESIDSTARPath> joinPaths = new List<ESIDSTARPath>();
            bool found = false;
            foreach (ESIDSTARPath path in Paths) {
                if (path.Points.Any(p => p.Identifier == starPointIdentifier)) { found = true; }
                if (found) { joinPaths.Add(path); }
            }
            if (!joinPaths.Any()) { return null; }
            returnValue.Paths = new List<ESIDSTARPath> { GetPathStartingAt(joinPaths.First(), starPointIdentifier) };
            if (joinPaths.Count > 1) {
                returnValue.Paths.AddRange(joinPaths.GetRange(1, (joinPaths.Count - 1)));
            }
        } else {
            // Without intermediate join, only paths whose first point is the named one are kept,
            // whole and unchanged.
            if (!Paths.Any(p => p.First().Identifier == starPointIdentifier)) { return null; }
            returnValue.Paths = Paths.Where(p => p.First().Identifier == starPointIdentifier).ToList();
        }
        return returnValue;
    }

    /// <summary>
    /// Copies points from the first match onward into a new path built on a shallow clone of the
    /// part; the result is empty if the identifier is absent. The new path's constructor also
    /// resets ByAtcOnly on the shared point objects.
    /// </summary>
    private ESIDSTARPath GetPathStartingAt(ESIDSTARPath path, string starPointIdentifier) {
        List<ESIDSTARPoint> points = new List<ESIDSTARPoint>();
        bool found = false;
        foreach (ESIDSTARPoint point in path.Points) {
            if (point.Identifier == starPointIdentifier) { found = true; }
            if (found) { points.Add(point); }
        }
        return new ESIDSTARPath(path.Part.Clone(), points);
    }

    /// <summary>
    /// Computed once from the joined points, e.g. points A, B, C give "ABC", then reused while
    /// non-empty, so later changes to Paths are not reflected. An empty route returns "No points"
    /// without caching.
    /// </summary>
    public string Identifier {
        get {
            if (Any()) {
                if (String.IsNullOrEmpty(_Identifier)) {
                    foreach (ESIDSTARPoint point in Points) {
                        _Identifier += point.Identifier;
                    }
                }
                return _Identifier;
            } else {
                return "No points";
            }
        }
    }

}
