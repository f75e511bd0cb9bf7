/*
 * Collects Section entries appended through AddArea, in call order, and exposes them as a
 * read-only list.
 */
using SelnoTix.Utility.GeoTools;
using Microsoft.SqlServer.Types;
using System.Collections.Generic;

namespace SelnoTix.Utility.GeoTools
{
    internal class SectionList : ISectionList
    {
        private List<ISection> _Distances;
        public IList<ISection> Distances 
        {
            get
            {
                // AsReadOnly wraps the live list, so callers see later additions but cannot add or
                // remove items themselves.
                return _Distances.AsReadOnly();
            }
        }

        public SectionList()
        {
            _Distances = new List<ISection>();
        }

        internal void AddArea(IAreaInfo info, double distance, double gcd)
        {
            _Distances.Add(new Section(info, distance, gcd));
        }

    }
}
