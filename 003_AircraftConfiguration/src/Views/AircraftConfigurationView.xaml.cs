/*
 * Code-behind for the aircraft grid. It stops users without the change-configuration right from
 * editing a row. For each row it checks the right through MUserRightsManager, using that row's
 * user name and password. BeginningEdit cancels the edit, while RowActivated marks the event
 * handled and sends a warning. A right-click on cell text also selects the row under the pointer.
 */
using AircraftConfiguration.DataAccess;
using CErrorController;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace AircraftConfiguration.Views
{
    /// <summary>
    /// Interaktionslogik für AircraftConfigurationView.xaml
    /// </summary>
    public partial class AircraftConfigurationView : UserControl
    {
        public AircraftConfigurationView()
        {
            InitializeComponent();
            // Removing each handler before adding it leaves exactly one subscription per event.
            this.AircraftGrid.RowActivated -= AircraftGrid_RowActivated;
            this.AircraftGrid.RowActivated += AircraftGrid_RowActivated;
            this.AircraftGrid.BeginningEdit -= AircraftGrid_BeginningEdit;
            this.AircraftGrid.BeginningEdit += AircraftGrid_BeginningEdit;
        }

        private void AircraftGrid_BeginningEdit(object sender, GridViewBeginningEditRoutedEventArgs e)
        {
            // A null row, or data that is not IAircraftInfoData, gives null, and that row stays
            // editable without any rights check.
            var item = e.Row != null ? e.Row.DataContext as IAircraftInfoData : null;
            if (item != null && !SelnoTix.Domain.Configurations.UserRights.MUserRightsManager.Instance.IsRight(item.User.UserName.UserName,
                                                                                                                  item.User.Password,
                                                                                                                  SelnoTix.Domain.Configurations.UserRights.EUserRightType.eChangeAircraftConfiguration))
            {
                // Cancelling stops the grid from entering edit mode for this row.
                e.Cancel = true;
            }
        }

        private void AircraftGrid_RowActivated(object sender, Telerik.Windows.Controls.GridView.RowEventArgs e)
        {
            // Reads the grid's SelectedItem rather than the event's row, so the check applies to
            // whatever row is currently selected.
            var selectedItem = this.AircraftGrid.SelectedItem as IAircraftInfoData;
            if (selectedItem != null)
            {
                if (!SelnoTix.Domain.Configurations.UserRights.MUserRightsManager.Instance.IsRight(selectedItem.User.UserName.UserName,
                                                                                                    selectedItem.User.Password,
                                                                                                    SelnoTix.Domain.Configurations.UserRights.EUserRightType.eChangeAircraftConfiguration))
                {
                    // The edit itself is cancelled in the grid's BeginningEdit handler.
                    e.Handled = true;
                    // Sent at warning level through the shared controller instance.
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.eWarning, "You don't have the necessary rights to edit this aircraft");
                }
            }
        }

        /// <summary>
        /// Only clicks on a TextBlock change the selection; clicks on other elements leave it as it
        /// was.
        /// </summary>
        private void RadGridView_MouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            var element = e.OriginalSource as FrameworkElement;
            if (element is TextBlock)
            {
                // Walks up the visual tree from the clicked text to its enclosing grid row, or
                // gives null if there is none.
                GridViewRow row = element.ParentOfType<GridViewRow>();
                if (row != null)
                {
                    row.IsSelected = true;
                }
            }
        }
    }
}
