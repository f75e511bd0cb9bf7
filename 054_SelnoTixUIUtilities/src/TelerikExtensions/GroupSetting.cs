/*
 * Records a grouping on the inherited PropertyName with an optional sort direction; null means
 * none was set.
 */
using System.ComponentModel;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class GroupSetting : PropertySetting
    {
        private ListSortDirection? _SortDirection;

        public ListSortDirection? SortDirection
        {
            get
            {
                return _SortDirection;
            }
            set
            {
                _SortDirection = value;
            }
        }        
    }
}
