/*
 * Holds an ordered list of procedure points with the part they belong to, plus thin list helpers
 * over Points.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.NavigationDatabase.Entity;

public class ESIDSTARPath {
    public ESIDSTARPath(ESIDSTARPart part, List<ESIDSTARPoint> path) {
        Part = part;
        // Sets ByAtcOnly on each point exactly when the part's ATC restriction is Both. The list
        // is stored by reference, so these flags and later removals act on the caller's list.
        path.ForEach(p => p.ByAtcOnly = part.ByATCOnly == ByATCType.Both);
        Points = path;
    }

    public List<ESIDSTARPoint> Points { get; set; }
    public ESIDSTARPart Part { get; set; }

    public bool Any() {
        return (Points != null && Points.Any());
    }

    public void RemoveAt(int index) {
        Points.RemoveAt(index);
    }

    /// <summary>
    /// First and Last throw on an empty list, while FirstOrDefault returns null instead.
    /// </summary>
    public ESIDSTARPoint First() {
        return Points.First();
    }

    public int Count() {
        return Points.Count;
    }

    public void RemoveRange(int index, int count) {
        Points.RemoveRange(index, count);
    }

    public bool IsMissedApproachPath() {
        // True if any point is a missed-approach point or the first leg of a missed approach.
        return Points.Any(point => point.IsMissedApproachPoint || point.IsFirstLegOfMissedApproach);
    }

    public ESIDSTARPoint Last() {
        return Points.Last();
    }

    public ESIDSTARPoint FirstOrDefault() {
        return Points.FirstOrDefault();
    }
}
