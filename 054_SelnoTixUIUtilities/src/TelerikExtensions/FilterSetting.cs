/*
 * Describes the filter state of the property named by the inherited PropertyName. It holds a list
 * of selected distinct values plus two optional Telerik FilterDescriptor conditions.
 */
using System.Collections.Generic;
using Telerik.Windows.Data;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class FilterSetting : PropertySetting
    {
        private List<FilterDescriptorSetting> _SelectedDistinctValues;
        private FilterDescriptor _Filter1;
        private FilterDescriptor _Filter2;
        
        /// <summary>
        /// The list has no setter and is created on first read, so it is never null; callers add to
        /// the returned list rather than replacing it.
        /// </summary>
        public List<FilterDescriptorSetting> SelectedDistinctValues
        {
            get
            {
                if (_SelectedDistinctValues == null)
                {
                    _SelectedDistinctValues = new List<FilterDescriptorSetting>();
                }

                return _SelectedDistinctValues;
            }
        }

        /// <summary>
        /// Filter1 and Filter2 are set independently, and either one may stay null.
        /// </summary>
        public FilterDescriptor Filter1
        {
            get
            {
                return _Filter1;
            }

            set
            {
                _Filter1 = value;
            }
        }

        public FilterDescriptor Filter2
        {
            get
            {
                return _Filter2;
            }

            set
            {
                _Filter2 = value;
            }
        }
    }
}
