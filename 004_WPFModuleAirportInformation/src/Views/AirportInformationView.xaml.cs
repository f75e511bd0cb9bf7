using System.Windows.Controls;

namespace WPFModule.AirportInformation.Views
{
    /// <summary>
    /// The airport search, the airport's data, contacts and remarks, and the module's commands.
    /// </summary>
    public partial class AirportInformationView : UserControl
    {
        public AirportInformationView()
        {
            InitializeComponent();
        }
    }
}
