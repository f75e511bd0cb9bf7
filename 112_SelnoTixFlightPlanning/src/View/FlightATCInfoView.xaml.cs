using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for FlightATCInfoView.xaml
    /// </summary>
    public partial class FlightATCInfoView : UserControl
    {
        /// <summary>
        /// Creates a new instance of <see cref="FlightATCInfoView"/> class.
        /// </summary>
        public FlightATCInfoView()
        {
            InitializeComponent();
            // Focus is set on Loaded because controls cannot take focus before they are in the
            // visual tree.
            Loaded += FlightATCInfoView_Loaded;
        }

        private void FlightATCInfoView_Loaded(object sender, RoutedEventArgs e)
        {
            // Focus starts on the aircraft count so it can be typed in at once.
            NumberOfAircraftsBox.Focus();
        }
    }
}
