/*
 * Hosts the flight message log as a user control whose content and bindings come entirely from its
 * XAML.
 */
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for FlightMessageLogView.xaml
    /// </summary>
    public partial class FlightMessageLogView : UserControl
    {
        #region Constructors
        public FlightMessageLogView()
        {
            InitializeComponent();
        }
        #endregion
    }
}
