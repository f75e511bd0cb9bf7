/*
 * Code-behind for the crew grid view that puts keyboard focus on the grid when it is loaded or
 * shown, and lets the keyboard drive a combo box inside open row details. The row-details handler
 * remembers the combo box of the details section last made visible and forgets it when that
 * section is hidden. The preview key handler uses that remembered box: F4 opens it and Escape
 * closes an open drop-down.
 */
using System.Windows;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace SelnoTix.FlightPlanning.View
{
    public partial class CrewView
    {
        /// <summary>
        /// Combo box of the currently shown row details, or null when none is tracked. The key
        /// handler does nothing while it is null.
        /// </summary>
        private RadComboBox currentDetailsComboBox = null;

        public CrewView()
        {
            InitializeComponent();
            Loaded += CrewView_Loaded;
            crewGrid.RowDetailsVisibilityChanged += crewGrid_RowDetailsVisibilityChanged;
            PreviewKeyDown += MainWindow_PreviewKeyDown;
            IsVisibleChanged += CrewView_IsVisibleChanged;
        }

        private void CrewView_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // The event fires on both showing and hiding, so focus is reset only while Visibility
            // is Visible.
            if (Visibility == Visibility.Visible)
            {
                initializeFocus();
            }
        }

        private void CrewView_Loaded(object sender, RoutedEventArgs e)
        {
            initializeFocus();
        }

        private void initializeFocus()
        {
            // Any exception from focusing or selecting is swallowed, so focus setup never throws
            // out of the Loaded or visibility handlers.
            try
            {
                crewGrid.Focus();
                if (crewGrid.Columns.Count >= 2)
                {
                    // When the grid has at least two columns, the second column, at index 1,
                    // becomes current.
                    crewGrid.CurrentColumn = crewGrid.Columns[1];
                }
                if (crewGrid.CurrentCell == null)
                    return;
                // The current cell's row item is selected only when that row is a GridViewRow.
                if (crewGrid.CurrentCell.ParentRow is GridViewRow)
                {
                    crewGrid.SelectedItem = crewGrid.CurrentCell.ParentRow.Item;
                }
            }
            catch
            {
            }
            
        }

        void crewGrid_RowDetailsVisibilityChanged(object sender, GridViewRowDetailsEventArgs e)
        {
            if (e == null)
                return;
            if(e.Visibility != null)
            {
                if (e.Visibility == System.Windows.Visibility.Visible)
                {
                    currentDetailsComboBox = e.DetailsElement.FindChildByType<RadComboBox>();
                }
                else if (e.DetailsElement != null
                    && e.DetailsElement.FindChildByType<RadComboBox>() == currentDetailsComboBox)
                {
                    currentDetailsComboBox = null;
                }
            }
        }

        void MainWindow_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e == null || currentDetailsComboBox == null)
                return;

            // F4 opens the drop-down and moves focus to it. Marking the event handled stops later
            // handlers from acting on the key.
            if (e.Key == Key.F4)
            {
                currentDetailsComboBox.IsDropDownOpen = true;
                currentDetailsComboBox.Focus();
                e.Handled = true;
            }
            else if (e.Key == Key.Escape && currentDetailsComboBox.IsDropDownOpen)
            {
                currentDetailsComboBox.IsDropDownOpen = false;
                e.Handled = true;
            }
        }
    }
}
