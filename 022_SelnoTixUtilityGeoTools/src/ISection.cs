/*
 * Contracts for a per-area entry holding Distance and GCD values, and for a list of such entries.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.GeoTools
{
    public interface ISection
    {
        IAreaInfo Info { get; }
        double Distance { get; }
        double GCD { get; }
    }

    public interface ISectionList
    {
        IList<ISection> Distances { get; }
    }
}
