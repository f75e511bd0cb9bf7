/*
 * A RadGridView whose built-in selection is turned off, so SelectedItem changes only through
 * SelectItemCommand. A preview mouse-down handler expands or collapses row details when a click
 * lands in a row but outside its DetailsPresenter, so clicks inside the expanded content leave it
 * as it is. EnableExpansionOnClick turns that behaviour off. EnableMultipleExpansions, which is
 * false by default, chooses between toggling each row and keeping only the most recently clicked
 * row open.
 */
using System.Windows;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class RadExternalSelectGridView : RadGridView
    {
        private RelayCommand<object> selectItemCommand;

        public RadExternalSelectGridView()
        {
            // With user selection off, clicks cannot select rows; selection arrives only through
            // SelectItemCommand.
            CanUserSelect = false;
            selectItemCommand = new RelayCommand<object>(SelectItem);
            PreviewMouseDown += RadExternalSelectGridView_PreviewMouseDown;
        }

        /// <summary>
        /// Holds the row opened last in single-expansion mode; it is null until the first expanding
        /// click.
        /// </summary>
        GridViewRow m_lastRow;
        /// <summary>
        /// The command parameter is assigned to SelectedItem exactly as given, null included.
        /// </summary>
        private void SelectItem(object o)
        {
            SelectedItem = o;
        }


        private void RadExternalSelectGridView_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            var src = e.OriginalSource as FrameworkElement;
            // The DetailsPresenter lookup tells a click inside expanded details apart from a click
            // on the row itself. The GridViewRow lookup alone would match both.
            var details = src.ParentOfType<DetailsPresenter>();
            var row = src.ParentOfType<GridViewRow>();
            if (EnableExpansionOnClick && row != null && details == null)
            {
                if (EnableMultipleExpansions)
                {
                    if (row != null)
                    {
                        if (row.DetailsVisibility == Visibility.Visible)
                        {
                            row.DetailsVisibility = Visibility.Collapsed;
                        }
                        else
                        {
                            row.DetailsVisibility = Visibility.Visible;
                        }
                    }

                }
                else
                {
                    // Single-expansion mode opens this row and collapses the previous one. A
                    // repeated click on the same row keeps it open.
                    row.DetailsVisibility = Visibility.Visible;

                    if (m_lastRow != null && row != m_lastRow)
                    {
                        m_lastRow.DetailsVisibility = Visibility.Collapsed;
                    }

                    m_lastRow = row;
                }
            }
        }

        #region Commands
        /// <summary>
        /// Exposes the RelayCommand for bindings; it was built without a can-execute check, so it
        /// can always run.
        /// </summary>
        public ICommand SelectItemCommand
        {
            get { return selectItemCommand; }
        }
        #endregion
        #region Dependency Properties
        /// <summary>
        /// Registered with a default of true and read by the click handler.
        /// </summary>
        public static readonly DependencyProperty EnableExpansionOnClickProperty = DependencyProperty.Register(
    "EnableExpansionOnClick", typeof(bool), typeof(RadExternalSelectGridView), new UIPropertyMetadata(true));

        /// <summary>
        /// Defaults to false, so unless this is changed only one row's details stay open at a time.
        /// </summary>
        public static readonly DependencyProperty EnableMultipleExpansionsProperty = DependencyProperty.Register(
            "EnableMultipleExpansions", typeof(bool), typeof(RadExternalSelectGridView), new UIPropertyMetadata(false));

        public bool EnableMultipleExpansions
        {
            get { return (bool)GetValue(EnableMultipleExpansionsProperty); }
            set { SetValue(EnableMultipleExpansionsProperty, value); }
        }

        public bool EnableExpansionOnClick
        {
            get { return (bool)GetValue(EnableExpansionOnClickProperty); }
            set { SetValue(EnableExpansionOnClickProperty, value); }
        }
        #endregion
    }
}
