/*
 * Adds IsValidForSave to route rows. It returns false for a null row, a missing departure or
 * destination, or an initial flight level that is null or not above zero, matching the row's
 * IDataErrorInfo checks.
 */
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.RouteEditor.ViewModel
{
    public static class RouteListViewItemExtensionMethods
    {
        public static bool IsValidForSave(this RouteListViewItem routeItem)
        {
            if (routeItem == null)
            {
                return false;
            }

            if(string.IsNullOrEmpty(routeItem.DepartureAirport) ||
                string.IsNullOrEmpty(routeItem.DestinationAirport) || 
                routeItem.InitialFlightlevel == null || 
                routeItem.InitialFlightlevel.Level <= 0 )
            {
                return false;
            }

            return true;
        }
    }
}
