using System.Windows.Controls;
using System.Windows;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for FlightProfilesView.xaml
    /// </summary>
    public partial class FlightProfilesView : UserControl
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of <see cref="FlightProfilesView"/> class.
        /// </summary>
        public FlightProfilesView()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Any focus inside the control, including on other children, sends focus back to the climb
        /// profile combo box.
        /// </summary>
        private void UserControl_GotFocus(object sender, RoutedEventArgs e)
        {
            ClimbProfileComboBox.Focus();
        }
        #endregion
    }
}
