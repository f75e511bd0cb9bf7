using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for FlightATCInfoWrap.xaml
    /// </summary>
    public partial class FlightATCInfoWrap : UserControl
    {
        public FlightATCInfoWrap()
        {
            // This code-behind only loads the XAML.
            InitializeComponent();
        }
    }
}
