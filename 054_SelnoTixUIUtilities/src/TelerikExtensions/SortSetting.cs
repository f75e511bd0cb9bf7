/*
 * Saved sort entry: the column name, the direction and its place among the grid's sort priorities.
 */
using System.ComponentModel;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class SortSetting
    {
        
        public string UniqueName { get; set; }

        public ListSortDirection SortDirection { get; set; }

        public int SortingIndex { get; set; }

    }
}
