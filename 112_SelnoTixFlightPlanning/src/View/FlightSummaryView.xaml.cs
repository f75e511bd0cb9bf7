using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// The summary panel of the flight view: the flight's number and its calculated flight log, zoomed by the
    /// summary zoom value of the flight view model.
    /// </summary>
    public partial class FlightSummaryView : UserControl
    {
        public FlightSummaryView()
        {
            InitializeComponent();
        }
    }
}
