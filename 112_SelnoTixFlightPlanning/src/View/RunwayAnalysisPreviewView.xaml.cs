/*
 * Hosts the runway analysis preview view; onClose clears the bindings set on the control itself.
 */
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace SelnoTix.FlightPlanning.View
{
	/// <summary>
	/// Interaction logic for RunwayAnalysisPreviewView.xaml
	/// </summary>
	public partial class RunwayAnalysisPreviewView : UserControl
    {
        public RunwayAnalysisPreviewView()
        {
            this.InitializeComponent();
        }

        public void onClose()
        {
            // Only this element's own bindings are cleared, not those of its children.
            BindingOperations.ClearAllBindings(this);
        }
    }
}
