/*
 * Picks the row style for a route list item from its nullable IsValid flag. A null flag gets the
 * indeterminate style, false gets the invalid style and true gets the valid style. Any item that
 * is not a RouteListViewItem gets no style from this selector.
 */
using SelnoTix.RouteEditor.ViewModel;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.RouteEditor.View
{
    public class RouteStyleSelector : StyleSelector
    {
        public override Style SelectStyle(object item, DependencyObject container)
        {
            if(!(item is RouteListViewItem routeListViewItem))
            {
                return null;
            }

            if(!routeListViewItem.IsValid.HasValue)
            {
                return RouteValidityIndeterminateStyle;
            }

            if(!routeListViewItem.IsValid.Value)
            {
                return InvalidRouteStyle;
            }
            
            return ValidRouteStyle; 
        }

        public Style RouteValidityIndeterminateStyle { get; set; }
        public Style ValidRouteStyle { get; set; }
        public Style InvalidRouteStyle { get; set; }
    }
}
