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
        /// Focus given to the control itself is sent on to the climb
        /// profile combo box.
        /// </summary>
        private void UserControl_GotFocus(object sender, RoutedEventArgs e)
        {
            if (e.OriginalSource == this)
            {
                ClimbProfileComboBox.Focus();
            }
        }
        #endregion
    }
}
