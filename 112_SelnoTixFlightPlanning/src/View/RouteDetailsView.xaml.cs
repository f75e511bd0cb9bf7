/*
 * Code-behind for the route details control, holding only a constructor that loads its XAML
 * layout.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for RouteDetailsView.xaml
    /// </summary>
    public partial class RouteDetailsView : UserControl
    {
        public RouteDetailsView()
        {
            InitializeComponent();
        }
    }
}
