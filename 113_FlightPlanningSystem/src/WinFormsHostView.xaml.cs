/*
 * Passes keyboard focus from this WPF control to the Windows Forms control it hosts. On load and
 * on every GotFocus, it focuses the host element and then its child.
 */
using System.Windows;
using System.Windows.Controls;

namespace FlightPlanningSystem
{
    /// <summary>
    /// Interaction logic for WinFormsHostView.xaml
    /// </summary>
    public partial class WinFormsHostView : UserControl
    {
        public WinFormsHostView()
        {
            this.InitializeComponent();
            // Without Focusable the control would not receive focus, so GotFocus would never run.
            this.Focusable = true;
            this.GotFocus += WinFormsHostView_GotFocus;
            this.Loaded += WinFormsHostView_Loaded;
        }

	    void WinFormsHostView_Loaded(object sender, RoutedEventArgs e)
        {
            WinFormsHostView_GotFocus(sender, e);
        }

	    void WinFormsHostView_GotFocus(object sender, RoutedEventArgs e)
        {
            winFormsHoster.Focus();
            #pragma warning disable CA1416 // Child is Only supported on platform 'windows'
	        // Focusing the hosted control itself gives it Windows Forms focus; a null Child throws
	        // here.
	        winFormsHoster.Child.Focus();
            #pragma warning restore CA1416 // Child is Only supported on platform 'windows'
        }
    }
}
