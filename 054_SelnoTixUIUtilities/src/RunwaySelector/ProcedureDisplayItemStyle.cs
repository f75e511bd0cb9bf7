/*
 * Picks a WPF style for each list item: for an AirportProcedureDisplayItem,
 * AvailableProcedureStyle or NotAvailableProcedureStyle depending on its IsAvailable flag.
 */
using SelnoTix.NavigationDatabase.Route;
using System.Windows;

namespace SelnoTix.UIUtilities.RunwaySelector
{
    public class ProcedureDisplayItemStyle : System.Windows.Controls.StyleSelector
   {
        public override Style SelectStyle(object item, DependencyObject container)
        {
            var procedureDisplayItem = item as AirportProcedureDisplayItem;
            if(procedureDisplayItem != null)
            {
                if (procedureDisplayItem.IsAvailable)
                    return AvailableProcedureStyle;
                else return NotAvailableProcedureStyle;
            }

            // Any other item, or null, gets no style from this selector.
            return null;
        }

        public Style AvailableProcedureStyle { get; set; }
        public Style NotAvailableProcedureStyle { get; set; }
    
  }
}
