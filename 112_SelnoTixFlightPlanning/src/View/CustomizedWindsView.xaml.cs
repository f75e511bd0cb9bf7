using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for CustomizedHistoricalWindsView.xaml
    /// </summary>
    public partial class CustomizedWindsView : UserControl
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of <see cref="CustomizedWindsView"/> class.
        /// </summary>
        public CustomizedWindsView()
        {
            // This code-behind only loads the XAML, so all months and probability behaviour is in
            // bindings.
            InitializeComponent();
        }
        #endregion
    }
}
