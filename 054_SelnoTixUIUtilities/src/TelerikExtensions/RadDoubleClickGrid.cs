/*
 * A RadGridView in which single clicks expand or collapse row details, and only a double-click
 * changes the selection. The constructor wires a mouse-up handler that toggles details and a
 * double-click handler that sets SelectedItem while isdClick is raised. OnSelectionChanging
 * cancels any selection change that arrives while that flag is down. The double-click handler also
 * records the time, so a mouse-up within 200 ms afterwards does not toggle the details again.
 * EnableMultipleExpansions chooses between toggling each row on its own and keeping only the most
 * recently clicked row open.
 */
using System;
using System.Windows;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class RadDoubleClickGrid : RadGridView
    {
        #region Fields

        /// <summary>
        /// Defaults to true, so by default each row's details toggle independently.
        /// </summary>
        public static readonly DependencyProperty EnableMultipleExpansionsProperty = DependencyProperty.Register(
            "EnableMultipleExpansions",
            typeof(bool),
            typeof(RadDoubleClickGrid),
            new UIPropertyMetadata(true));

        #endregion Fields

        #region Constructors

        public RadDoubleClickGrid()
        {
            PreviewMouseUp += ASRadGridView_PreviewMouseDown;
            PreviewMouseDoubleClick += ASRadGridView_MouseDoubleClick;
        }

        #endregion Constructors

        #region Properties

        public bool EnableMultipleExpansions
        {
            get => (bool)GetValue(EnableMultipleExpansionsProperty);

            set => SetValue(EnableMultipleExpansionsProperty, value);
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// isdClick is raised only around the SelectedItem assignment, so OnSelectionChanging lets
        /// exactly that one change through. The row is found by walking up the visual tree from the
        /// clicked element.
        /// </summary>
        private void ASRadGridView_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            isdClick = true;
            var row = (e.OriginalSource as FrameworkElement).ParentOfType<GridViewRow>();
            if (row != null)
            {
                SelectedItem = row.DataContext;
            }

            isdClick = false;
            // Read by the mouse-up handler to suppress the toggle that belongs to this
            // double-click.
            lastDoubleClick = DateTime.Now;
        }

        /// <summary>
        /// Holds the row whose details were last opened in single-expansion mode; it is null until
        /// the first click.
        /// </summary>
        private GridViewRow m_lastRow;
        private bool isdClick;
        private DateTime lastDoubleClick;
        private void ASRadGridView_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            var row = (e.OriginalSource as FrameworkElement).ParentOfType<GridViewRow>();
            if (row != null)
            {
                if (EnableMultipleExpansions)
                {
                    // Example: a mouse-up 150 ms after the last double-click is ignored, while one
                    // 250 ms after it toggles the row.
                    if ((DateTime.Now - lastDoubleClick).TotalMilliseconds > 200)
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
                }
                else
                {
                    // In single-expansion mode this row is opened and the previously opened row is
                    // collapsed. Clicking the same row again leaves it open rather than toggling
                    // it.
                    row.DetailsVisibility = Visibility.Visible;

                    if (m_lastRow != null && row != m_lastRow)
                    {
                        m_lastRow.DetailsVisibility = Visibility.Collapsed;
                    }

                    m_lastRow = row;
                }
            }
        }

        /// <summary>
        /// Any selection change raised while isdClick is false is cancelled, so only the
        /// double-click path can select.
        /// </summary>
        protected override void OnSelectionChanging(SelectionChangingEventArgs args)
        {
            if (!isdClick)
            {
                args.Cancel = true;
            }
            else
            {
                base.OnSelectionChanging(args);
            }
        }

        #endregion Methods
    }
}
