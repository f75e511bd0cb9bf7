using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
	/// <summary>
	/// Interaction logic for SelectProcedureView.xaml
	/// </summary>
	public partial class SelectProcedureView : UserControl
    {
        public SelectProcedureView()
        {
            // The view only loads its markup; any behaviour lives in XAML and its bindings.
            InitializeComponent();
        }
    }
}
