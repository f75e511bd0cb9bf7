// Stand-in for Telerik UI for WPF's grid (RadGridView): the editing, validation, insertion and
// export members that 062's table grid uses. The grid raises them from the WPF DataGrid's own
// editing events; Export writes the grid's rows as an ExcelML (SpreadsheetML 2003) workbook.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Xml;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.GridView.Cells;

namespace Telerik.Windows.Controls
{
    /// <summary>
    /// Maps the DataGrid's editing events onto the Telerik-named ones. Beginning an edit records
    /// the row in RowInEditMode. Cell and row edits are validated first, and a failed validation
    /// cancels the edit. A row edit counts as an insert when its DataRowView IsNew is set. The
    /// delete command raises Deleted. Export writes DataRowView items as a SpreadsheetML workbook
    /// of string cells.
    /// </summary>
    public enum ExportFormat
    {
        ExcelML,
        Csv,
        Html,
        Text
    }

    public class GridViewExportOptions
    {
        public ExportFormat Format { get; set; }
        public bool ShowColumnHeaders { get; set; }
        public bool ShowColumnFooters { get; set; }
        public bool ShowGroupFooters { get; set; }
    }

    /// <summary>The cell of a row (item) and column.</summary>
    public class GridViewCellInfo
    {
        public GridViewCellInfo(object item, GridViewColumn column)
        {
            Item = item;
            Column = column;
        }

        public object Item { get; }
        public GridViewColumn Column { get; }
    }

    public static class VisualTreeExtensions
    {
        public static IEnumerable<T> ChildrenOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
            {
                var child = VisualTreeHelper.GetChild(element, i);
                if (child is T found)
                    yield return found;
                foreach (var descendant in child.ChildrenOfType<T>())
                    yield return descendant;
            }
        }
    }

    public partial class RadGridView
    {
        public new event EventHandler<GridViewBeginningEditRoutedEventArgs> BeginningEdit;
        public new event EventHandler<GridViewPreparingCellForEditEventArgs> PreparingCellForEdit;
        public event EventHandler<GridViewCellValidatingEventArgs> CellValidating;
        public event EventHandler<GridViewCellEditEndedEventArgs> CellEditEnded;
        public event EventHandler<GridViewRowValidatingEventArgs> RowValidating;
        public event EventHandler<GridViewRowEditEndedEventArgs> RowEditEnded;
        public event EventHandler<GridViewAddingNewEventArgs> AddingNewDataItem;
        public event EventHandler<GridViewDeletedEventArgs> Deleted;
        public event EventHandler<EventArgs> DataLoaded;

        /// <summary>The current cell, in the grid's Telerik columns.</summary>
        public GridViewCellInfo CurrentCellInfo
        {
            get { return new GridViewCellInfo(base.CurrentCell.Item, base.CurrentCell.Column as GridViewColumn); }
            set { base.CurrentCell = new DataGridCellInfo(value.Item, value.Column); }
        }

        /// <summary>The row being edited, null when none is.</summary>
        public GridViewRow RowInEditMode { get; private set; }

        /// <summary>Adds a new row at the end and starts editing it.</summary>
        public void BeginInsert()
        {
            // Inserting works here only when ItemsSource is a DataView or DataTable, and does
            // nothing otherwise. Telerik's grid also adds new items to other collection sources.
            var view = (ItemsSource as DataView) ?? (ItemsSource as DataTable)?.DefaultView;
            var row = view?.AddNew();
            if (row == null)
                return;
            AddingNewDataItem?.Invoke(this, new GridViewAddingNewEventArgs());
            base.CurrentCell = new DataGridCellInfo(row, base.Columns.FirstOrDefault());
            BeginEdit();
        }

        /// <summary>Writes the rows with the visible columns' headers as ExcelML.</summary>
        public void Export(Stream stream, GridViewExportOptions options)
        {
            // This stub ignores options.Format and the footer flags and always writes ExcelML.
            // Telerik's grid writes the format that Format names, such as CSV or HTML.
            var columns = base.Columns.Where(c => c.Visibility == Visibility.Visible).ToList();
            using (var writer = XmlWriter.Create(stream, new XmlWriterSettings { Indent = true }))
            {
                const string ss = "urn:schemas-microsoft-com:office:spreadsheet";
                writer.WriteStartElement("Workbook", ss);
                writer.WriteStartElement("Worksheet", ss);
                writer.WriteAttributeString("Name", ss, "Sheet1");
                writer.WriteStartElement("Table", ss);
                if (options.ShowColumnHeaders)
                    WriteRow(writer, columns.Select(c => c.Header?.ToString()));
                foreach (var item in Items.OfType<DataRowView>())
                    WriteRow(writer, columns.Select(c => item.Row.Table.Columns.Contains(c.SortMemberPath ?? c.Header?.ToString() ?? "") ? item[c.SortMemberPath ?? c.Header.ToString()]?.ToString() : null));
                writer.WriteEndElement();
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
        }

        private static void WriteRow(XmlWriter writer, IEnumerable<string> values)
        {
            const string ss = "urn:schemas-microsoft-com:office:spreadsheet";
            writer.WriteStartElement("Row", ss);
            foreach (var value in values)
            {
                writer.WriteStartElement("Cell", ss);
                writer.WriteStartElement("Data", ss);
                writer.WriteAttributeString("Type", ss, "String");
                writer.WriteString(value ?? string.Empty);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }

        private void HookEditing()
        {
            base.BeginningEdit += (s, e) =>
            {
                RowInEditMode = e.Row as GridViewRow;
                var args = new GridViewBeginningEditRoutedEventArgs { Row = e.Row as GridViewRowItem };
                BeginningEdit?.Invoke(this, args);
                e.Cancel = args.Cancel;
            };
            base.PreparingCellForEdit += (s, e) => PreparingCellForEdit?.Invoke(this, new GridViewPreparingCellForEditEventArgs(e.Column as GridViewColumn, e.EditingElement));
            CellEditEnding += (s, e) =>
            {
                var cell = new GridViewCell { Column = e.Column as GridViewColumn };
                object oldValue = (e.Row.Item as DataRowView)?[e.Column.SortMemberPath ?? string.Empty];
                // Only a TextBox editor yields a new value here, and any other editing element
                // gives null. Telerik's grid passes on the editor's value.
                object newValue = (e.EditingElement as TextBox)?.Text;
                var validating = new GridViewCellValidatingEventArgs(cell, newValue);
                CellValidating?.Invoke(this, validating);
                if (!validating.IsValid)
                {
                    e.Cancel = true;
                    return;
                }
                CellEditEnded?.Invoke(this, new GridViewCellEditEndedEventArgs(cell, oldValue, newValue));
            };
            RowEditEnding += (s, e) =>
            {
                var row = new GridViewRowItem(RowCells(e.Row.Item));
                var validating = new GridViewRowValidatingEventArgs(row);
                RowValidating?.Invoke(this, validating);
                if (!validating.IsValid)
                {
                    e.Cancel = true;
                    return;
                }
                RowInEditMode = null;
                RowEditEnded?.Invoke(this, new GridViewRowEditEndedEventArgs(row, e.EditAction == DataGridEditAction.Cancel ? GridViewEditAction.Cancel : GridViewEditAction.Commit,
                    (e.Row.Item as DataRowView)?.IsNew == true ? GridViewEditOperationType.Insert : GridViewEditOperationType.Edit));
            };
            AddHandler(System.Windows.Input.CommandManager.ExecutedEvent, new System.Windows.Input.ExecutedRoutedEventHandler((s, e) =>
            {
                if (e.Command == DataGrid.DeleteCommand)
                    Deleted?.Invoke(this, new GridViewDeletedEventArgs());
            }), true);
            // DataLoaded fires here when DataContext changes. Telerik's grid raises it once the
            // grid has loaded its items.
            DataContextChanged += (s, e) => DataLoaded?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>The grid's rows are GridViewRows.</summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new GridViewRow();
        }

        private IEnumerable<GridViewCellBase> RowCells(object item)
        {
            var row = item as DataRowView;
            return base.Columns.Select(c => (GridViewCellBase)new GridViewCell
            {
                Column = c as GridViewColumn,
                Value = row != null && c.SortMemberPath != null && row.Row.Table.Columns.Contains(c.SortMemberPath) ? row[c.SortMemberPath] : null
            }).ToList();
        }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public enum GridViewNewRowPosition { None, Top, Bottom }

    public enum GridViewEditAction { Cancel, Commit }

    public enum GridViewEditOperationType { Insert, Edit }

    public class GridViewScrollViewer : ScrollViewer
    {
    }

    public class GridViewCellBase : Control
    {
        public GridViewColumn Column { get; set; }
    }

    public partial class GridViewCell : GridViewCellBase
    {
        public object Value { get; set; }
    }

    /// <summary>A row with its cells.</summary>
    public class GridViewRowItem : DataGridRow
    {
        public GridViewRowItem()
        {
        }

        public GridViewRowItem(IEnumerable<GridViewCellBase> cells)
        {
            Cells = cells.ToList();
        }

        public IList<GridViewCellBase> Cells { get; } = new List<GridViewCellBase>();
    }

    public class GridViewBeginningEditRoutedEventArgs : RoutedEventArgs
    {
        public GridViewRowItem Row { get; set; }
        public bool Cancel { get; set; }
    }

    public class GridViewPreparingCellForEditEventArgs : EventArgs
    {
        public GridViewPreparingCellForEditEventArgs(GridViewColumn column, FrameworkElement editingElement)
        {
            Column = column;
            EditingElement = editingElement;
        }

        public GridViewColumn Column { get; }
        public FrameworkElement EditingElement { get; }
    }

    public class GridViewCellValidatingEventArgs : EventArgs
    {
        public GridViewCellValidatingEventArgs(GridViewCellBase cell, object newValue)
        {
            Cell = cell;
            NewValue = newValue;
        }

        public GridViewCellBase Cell { get; }
        public object NewValue { get; }
        public bool IsValid { get; set; } = true;
        public string ErrorMessage { get; set; }
    }

    public class GridViewRowValidatingEventArgs : EventArgs
    {
        public GridViewRowValidatingEventArgs(GridViewRowItem row)
        {
            Row = row;
        }

        public GridViewRowItem Row { get; }
        public bool IsValid { get; set; } = true;
    }

    public class GridViewRowEditEndedEventArgs : EventArgs
    {
        public GridViewRowEditEndedEventArgs(GridViewRowItem row, GridViewEditAction editAction, GridViewEditOperationType editOperationType)
        {
            Row = row;
            EditAction = editAction;
            EditOperationType = editOperationType;
        }

        public GridViewRowItem Row { get; }
        public GridViewEditAction EditAction { get; }
        public GridViewEditOperationType EditOperationType { get; }
    }

    public class GridViewAddingNewEventArgs : EventArgs
    {
    }

    public class GridViewDeletedEventArgs : EventArgs
    {
    }
}

namespace Telerik.Windows.Controls.GridView.Cells
{
    public class GridViewCellEditEndedEventArgs : EventArgs
    {
        public GridViewCellEditEndedEventArgs(GridViewCellBase cell, object oldData, object newData)
        {
            Cell = cell;
            OldData = oldData;
            NewData = newData;
        }

        public GridViewCellBase Cell { get; }
        public object OldData { get; }
        public object NewData { get; }
    }
}
