/*
 * Read-only event data that pairs the step to take after a route edit with the edited list item,
 * both set in the constructor.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
	public class RouteEditFinishedEventArgs
	{
		public RouteEditFinishedEventArgs(AfterRouteEditAction afterRouteEditAction, RouteListViewItem routeListViewItem)
		{
			AfterRouteEditAction = afterRouteEditAction;

			RouteListViewItem = routeListViewItem;
		}

		public AfterRouteEditAction AfterRouteEditAction { get; }

		public RouteListViewItem RouteListViewItem { get; }
	}
}
