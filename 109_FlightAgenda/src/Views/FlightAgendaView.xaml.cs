using System.Windows.Controls;

namespace FlightAgenda.Views
{
    /// <summary>
    /// The agenda's flights in a grid with multi-selection, and the fields that set days and dates of all of them.
    /// </summary>
    public partial class FlightAgendaView : UserControl
    {
        public FlightAgendaView()
        {
            InitializeComponent();
        }
    }
}
