/*
 * Code-behind for a fuel view that, outside the designer, supplies a pound and kilogram unit list
 * as a resource, and focuses the cruise profile box each time it loads.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    public partial class FuelView : UserControl
    {
        public FuelView()
        {
            InitializeComponent();

            if (DesignerProperties.GetIsInDesignMode(this))
            {
            }
            else
            {
                // Added only at run time, after InitializeComponent, under the key
                // "AvailableUnits".
                this.Resources.Add("AvailableUnits", new List<IMassUnit>() { new Pound(), new Kilogram() });
            }
        }

        void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Put focus on the cruise profile box each time the view is loaded
            CruiseProfileBox.Focus();
        }
    }
}
