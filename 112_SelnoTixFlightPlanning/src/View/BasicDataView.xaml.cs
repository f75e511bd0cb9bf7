/*
 * Code-behind for a view that offers pound and kilogram as mass units through a resource. Once it
 * is loaded with a FlightViewModel context, it focuses the aircraft combo box. It passes hovered
 * route point items to the flight data controller and forwards the date picker's key presses to
 * that picker.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.UIUtilities;
using SelnoTix.UIUtilities.Route;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.FlightPlanning.View
{
    public partial class BasicDataView
    {
        public BasicDataView()
        {
            InitializeComponent();

            this.Resources.Add("AvailableUnits", new List<IMassUnit>() { new Pound(), new Kilogram() });
            this.Loaded += BasicDataView_Loaded;
        }

        private void BasicDataView_Loaded(object sender, RoutedEventArgs e)
        {
            // Focus is set only for a FlightViewModel context, and any other context leaves focus
            // where it was.
            if (!(DataContext is FlightViewModel))
                return;

            Keyboard.Focus(AircraftComboBox);

        }

        private void RIFDPItemGrid_MouseMove(object sender, MouseEventArgs e)
        {
            var border = sender as FrameworkElement;
            if (border == null)
                return;

            var item = border.DataContext as RoutePointViewItem;
            if (item == null)
                return;

            var viewmodel = DataContext as FlightViewModel;
            if (viewmodel == null)
                return;

            // Every mouse move over an item calls AddTemporaryItem with false for that route
            // point. A sender, item or context of another type is ignored.
            viewmodel.FlightDataController.AddTemporaryItem(item.RoutePoint, false);
        }

        private void DOFDatePicker_OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            var src = sender as ASDatePicker;
            if (src == null)
                return;
            src.SendKey(e);
        }
    }
}
