using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.Layout
{
    /// <summary>
    /// The "Load Layout" popup: the layouts to choose from, with load and cancel.
    /// </summary>
    public partial class PopupLoadLayoutView : UserControl
    {
        public PopupLoadLayoutView(PopupLoadLayoutViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
