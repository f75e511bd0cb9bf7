using System.Windows.Controls;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.Views
{
    /// <summary>
    /// The ICAO FPL Lite form; its data context is the module's MainICAOLiteViewModel.
    /// </summary>
    public partial class MainICAOFPLView : UserControl
    {
        public MainICAOFPLView()
        {
            InitializeComponent();
        }
    }
}
