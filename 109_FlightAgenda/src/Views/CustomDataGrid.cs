/*
 * A DataGrid that copies its SelectedItems into a bindable dependency property. Each selection
 * change runs the handler, which assigns the grid's SelectedItems to SelectedItemsList, so a
 * binding on that property can follow the current selection.
 */
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace FlightAgenda.Views
{
    public class CustomDataGrid : DataGrid
    {
        public CustomDataGrid()
        {
            SelectionChanged += CustomDataGrid_SelectionChanged;
        }

        private void CustomDataGrid_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SelectedItemsList = SelectedItems;
        }

        /// <summary>
        /// The default value is null, so SelectedItemsList stays null until the first selection
        /// change.
        /// </summary>
        public static readonly DependencyProperty SelectedItemsListProperty =
                                                   DependencyProperty.Register("SelectedItemsList",
                                                   typeof(IList),
                                                   typeof(CustomDataGrid),
                                                   new PropertyMetadata(null));

        public IList SelectedItemsList
        {
            get => (IList)GetValue(SelectedItemsListProperty);
            set => SetValue(SelectedItemsListProperty, value);
        }

    }
}
