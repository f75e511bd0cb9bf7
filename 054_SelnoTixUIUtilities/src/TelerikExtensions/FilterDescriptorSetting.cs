/*
 * A plain holder for one filter condition: the member it applies to, a Telerik FilterOperator, the
 * value to compare against, and whether text comparison is case sensitive. It has no behaviour of
 * its own, and FilterSetting keeps a list of these as selected distinct values.
 */
using Telerik.Windows.Data;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class FilterDescriptorSetting
    {
        private string _Member;
        private Telerik.Windows.Data.FilterOperator _Operator;
        private object _Value;
        private bool _IsCaseSensitive;

        public string Member
        {
            get
            {
                return _Member;
            }
            
            set
            {
                _Member = value;
            }
        }

        public Telerik.Windows.Data.FilterOperator Operator
        {
            get
            {
                return _Operator;
            }

            set
            {
                _Operator = value;
            }
        }

        /// <summary>
        /// Typed as object so a value of any member type fits; it starts as null.
        /// </summary>
        public object Value
        {
            get
            {
                return _Value;
            }

            set
            {
                _Value = value;
            }
        }

        /// <summary>
        /// Starts as false, so comparisons ignore case unless this is set.
        /// </summary>
        public bool IsCaseSensitive
        {
            get
            {
                return _IsCaseSensitive;
            }

            set
            {
                _IsCaseSensitive = value;
            }
        }
    }
}
