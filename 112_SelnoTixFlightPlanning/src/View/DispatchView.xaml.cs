using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// The dispatch step of the flight view: the ATC flight plan and the dispatch commands of the dispatch view model.
    /// </summary>
    public partial class DispatchView : UserControl
    {
        public DispatchView()
        {
            InitializeComponent();
        }
    }
}
