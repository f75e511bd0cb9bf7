/*
 * WPF style selector for approach rows. NoApproachDisplayItem entries get NoApproachItemStyle,
 * other ApproachDisplayItem entries get ApproachItemStyle, and any other item gets no style.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class ApproachDisplayItemStyle : StyleSelector
    {
        public Style ApproachItemStyle { get; set; }
        public Style NoApproachItemStyle { get; set; }

        public override Style SelectStyle(object item, DependencyObject container)
        {
            if (item is ApproachDisplayItem)
            {
                if (item is NoApproachDisplayItem)
                {
                    return NoApproachItemStyle;
                }
                return ApproachItemStyle;
            }
            return null;
        }
    }
}
