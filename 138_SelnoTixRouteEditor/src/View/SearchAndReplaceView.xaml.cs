using SelnoTix.RouteEditor.ViewModel;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.RouteEditor.View
{
    /// <summary>
    /// Interaction logic for SearchAndReplaceView.xaml
    /// </summary>
    public partial class SearchAndReplaceView : UserControl
    {
        #region Constructor
        public SearchAndReplaceView()
        {
            InitializeComponent();
        }
        #endregion
        #region EventHandlers
        /// <summary>
        /// Runs on every focus change inside the control, including bubbled events from child
        /// elements, so it has to guard itself against re-focusing.
        /// </summary>
        private void SearchAndReplaceView_OnGotFocus(object sender, RoutedEventArgs e)
        {
            // set focus only on the first couple of times the window gets focus, as otherwise
            // if the user selects another window (e.g. the map) then the focus reverts to where
            // we focus here, the find what text box, annoying.

            var viewModel = DataContext as SearchAndReplaceViewModel;
            // Once the view model records that focus was set, later focus events leave the caret
            // wherever the user put it.
            if (viewModel != null &&
                viewModel.HasFocusBeenSet)
            {
                return;
            }
            
            // With no view model as DataContext, nothing is recorded, so the box is focused on
            // every focus event.
            FindWhatTextBox.Focus();
            if (viewModel != null)
            {
                // The flag lives on the view model, so a new DataContext starts with the search
                // box focusing again.
                viewModel.HasFocusBeenSet = true;
            }
           
        }

        #endregion
    }
}
