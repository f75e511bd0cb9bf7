/*
 * Builds a Telerik grid filter on the AutoMan member: the localized All label yields an
 * is-not-null test, any other text an equality test against that exact text.
 */
using Telerik.Windows.Data;

namespace SelnoTix.FlightList
{
    public class StatusFilterItem : FilterDescriptor
    {
        public StatusFilterItem(string type)
        {
            if (type == Strings.FlightListView_TypeFilter_TypeName_All)
            {
                Member = "AutoMan";
                Operator = FilterOperator.IsNotNull;
            }
            else
            {
                Member = "AutoMan";
                Operator = FilterOperator.IsEqualTo;
                Value = type;
            }
        }

        public string Description { get; set; }

        public override string ToString()
        {
            return Value.ToString();
        }
    }
}
