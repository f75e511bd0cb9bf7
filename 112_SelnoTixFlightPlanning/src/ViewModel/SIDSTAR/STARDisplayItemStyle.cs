/*
 * WPF style selector for arrival rows. NoSTARDisplayItem gets NoSTARItemStyle, any other
 * STARDisplayItem gets STARItemStyle, and items of other types get no style.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class STARDisplayItemStyle : StyleSelector
    {
        public Style STARItemStyle { get; set; }
        public Style NoSTARItemStyle { get; set; }

        public override Style SelectStyle(object item, DependencyObject container)
        {
            if (item is STARDisplayItem)
            {
                if (item is NoSTARDisplayItem)
                {
                    return NoSTARItemStyle;
                }
                return STARItemStyle;
            }
            return null;
        }
    }
}
