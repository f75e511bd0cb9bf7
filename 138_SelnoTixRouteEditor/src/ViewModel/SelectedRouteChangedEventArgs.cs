/*
 * Carries one route row as event data; the row is given at construction and can be replaced
 * afterwards.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    public class SelectedRouteChangedEventArgs
    {
        public SelectedRouteChangedEventArgs(RouteListViewItem selectedRoute)
        {
            SelectedRoute = selectedRoute;
        }

        public RouteListViewItem SelectedRoute { get; set; }
    }
}
