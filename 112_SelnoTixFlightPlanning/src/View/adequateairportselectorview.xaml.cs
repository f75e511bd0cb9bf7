/*
 * Code-behind for a user control that only builds its XAML-declared layout and adds no behavior.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for AdequateAirportSelectorView.xaml
    /// </summary>
    public partial class AdequateAirportSelectorView : UserControl
    {
        public AdequateAirportSelectorView()
        {
            // Creates the elements declared in the XAML; without this call the control shows
            // nothing.
            InitializeComponent();
        }
    }
}
