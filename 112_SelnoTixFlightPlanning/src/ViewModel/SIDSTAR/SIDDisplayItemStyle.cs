/*
 * WPF style selector for departure rows that picks a style by the row's concrete type.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class SIDDisplayItemStyle : StyleSelector
    {
        public Style SIDItemStyle { get; set; }
        public Style MissedApproachItemStyle { get; set; }
        public Style NoSIDItemStyle { get; set; }

        public override Style SelectStyle(object item, DependencyObject container)
        {
            if (item is SIDDisplayItem)
            {
                // Subtypes are tested before falling back to SIDItemStyle, because every
                // missed-approach and NO SID row is also a SIDDisplayItem. Items that are not SID
                // rows get null.
                if (item is MissedApproachDisplayItem)
                {
                    return MissedApproachItemStyle;
                }
                if (item is NoSIDDisplayItem)
                {
                    return NoSIDItemStyle;
                }
                return SIDItemStyle;
            }
            return null;
        }
    }
}
