/*
 * Constructs the selector: sizes it to the screen, closes the dialog box, hides the test child
 * window whenever it closes, records the initial no-items state and registers keyboard shortcuts.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASOtherInfoSelector
{
    /// <summary>
    /// Interaction logic for ASOtherInfoSelector.xaml
    /// </summary>
    public partial class ASOtherInfoSelector : UserControl
    {
        public ASOtherInfoSelector()
        {
            InitializeComponent();

            this.InitializeDimensions();
            // The unset value is Visible, so setting Hidden makes the change callback close
            // testChildWindow.
            this.DialogBoxVisibility = Visibility.Hidden;
            this.testChildWindow.Closed += new System.EventHandler(this.testChildWindow_Closed);
            this.prevNoItemsChecked = this.noItemsChkBox.IsChecked;
            this.InitializeShortcuts();
        }
    }
}
