using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.Layout
{
    /// <summary>
    /// The "Save Layout" popup: the new layout's name (with a note when it replaces a layout), with save and cancel.
    /// </summary>
    public partial class PopupSaveLayoutView : UserControl
    {
        public PopupSaveLayoutView(PopupSaveLayoutViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
