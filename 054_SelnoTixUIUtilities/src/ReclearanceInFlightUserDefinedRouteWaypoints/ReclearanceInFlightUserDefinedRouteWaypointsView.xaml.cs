/*
 * Code-behind for a waypoint entry view that tells callers which control should take focus, based
 * on the bound view model's selection mode. In coordinate mode that is the Latitude box, and in
 * waypoint mode the WaypointSelector. It also moves keyboard focus onto the WaypointSelector
 * whenever that selector raises GotFocus.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints
{
    public partial class ReclearanceInFlightUserDefinedRouteWaypointsView : UserControl
    {
        public ReclearanceInFlightUserDefinedRouteWaypointsView()
        {
            InitializeComponent();
        }

        public IInputElement FocusedElement
        {
            get
            {
                // A DataContext of any other type is handled like a missing view model, and the
                // property returns null.
                var viewModel = DataContext as ReclearanceInFlightUserDefinedRouteWaypointsViewModel;
                if (viewModel == null)
                {
                    return null;
                }
                
                if (viewModel.SelectedWaypointSelection == WaypointSelection.Coordinate)
                {
                    return this.Latitude;
                }
                if (viewModel.SelectedWaypointSelection == WaypointSelection.Waypoint)
                {
                    return this.WaypointSelector;
                }
                // Any selection value other than these two also yields null.
                return null;

            }
        }

        private void WaypointSelector_GotFocus(object sender, RoutedEventArgs e)
        {
            Keyboard.Focus(this.WaypointSelector);
        }
    }
}
