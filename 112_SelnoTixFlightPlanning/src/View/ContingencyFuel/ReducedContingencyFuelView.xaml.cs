/*
 * Code-behind whose mouse-move handler links a hovered grid item to the view model. It looks up
 * the item's string tag through the view model and passes the resulting route point to the data
 * controller as a temporary item.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanning.ViewModel.ContingencyFuel;
using SelnoTix.UIUtilities.Route;

namespace SelnoTix.FlightPlanning.View.ContingencyFuel
{
    /// <summary>
    /// Interaction logic for ReducedContingencyFuelView.xaml
    /// </summary>
    public partial class ReducedContingencyFuelView : UserControl
    {
        public ReducedContingencyFuelView()
        {
            InitializeComponent();
        }

        private void RCFDPItemGrid_MouseMove(object sender, MouseEventArgs e)
        {
            if (!(sender is FrameworkElement element))
            {
                return;
            }

            if (!(DataContext is ReducedContingencyFuelViewModel viewModel))
            {
                return;
            }

            // The hovered element's own data context must be a string tag; any other kind of item
            // ends the handler with no effect.
            if (!(element.DataContext is string tag))
            {
                return;
            }

            RoutePointViewItem rcfDecisionPoint = viewModel.GetRCFDecisionPoint(tag);
            // A tag the view model cannot resolve yields null, and nothing is added.
            if (rcfDecisionPoint == null)
            {
                return;
            }

            // This runs on every mouse move over a matching grid.
            viewModel.DataController.AddTemporaryItem(rcfDecisionPoint.RoutePoint, false);
        }
    }
}
