namespace SelnoTix.FlightList
{
    /// <summary>
    /// Contains details about the progress/completion of the route optimization for a FlightListItem
    /// </summary>
    public class FlightListRouteOptimizationNotificationItem : FlightListNotificationItem
    {
        /// <summary>
        /// Carries no data of its own; all members come from FlightListNotificationItem.
        /// </summary>
        public FlightListRouteOptimizationNotificationItem()
        {
        }
    }
}
