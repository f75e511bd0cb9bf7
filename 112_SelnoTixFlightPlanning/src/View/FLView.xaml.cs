using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for FLView.xaml
    /// </summary>
    public partial class FLView : UserControl
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of <see cref="FLView"/> class.
        /// </summary>
        public FLView()
        {
            // This code-behind only loads the XAML, and the flight level choice is made through
            // bindings.
            InitializeComponent();
        }
        #endregion
    }
}
