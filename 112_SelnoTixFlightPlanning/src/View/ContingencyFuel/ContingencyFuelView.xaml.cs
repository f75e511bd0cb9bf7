/*
 * Code-behind for a user control that only loads its XAML layout and holds no state or handlers of
 * its own.
 */
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace SelnoTix.FlightPlanning.View.ContingencyFuel
{
    /// <summary>
    /// Interaction logic for ContingencyFuelView.xaml
    /// </summary>
    public partial class ContingencyFuelView : UserControl
    {
        public ContingencyFuelView()
        {
            InitializeComponent();
        }
    }
}
