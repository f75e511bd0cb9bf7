/*
 * Code-behind for a grid that edits one data set held by a DataEditorItemViewModel, which every
 * handler reads from DataContext. Grid events feed the view model: cell and row validation report
 * errors to it, and edits, inserts and deletes mark it dirty. The dirty flag is saved when a row
 * edit begins or a row is added, so that a cancelled edit can restore it. When data loads, hidden
 * columns are switched off and sorting is set from the data set's SortColumns. It also fills empty
 * line numbers, forces upper case in some columns, handles Ctrl+S and Escape, and exports the grid
 * to an XML file.
 */
using SelnoTix.DataEditor.DataReader;
using SelnoTix.DataEditor.Helpers;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using GalaSoft.MvvmLight.Command;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using SelnoTix.Utility.ASErrorHandling;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.GridView.Cells;
using GridViewColumn = Telerik.Windows.Controls.GridViewColumn;

namespace SelnoTix.DataEditor.View
{
    // ReSharper disable once RedundantExtendsListEntry
    public partial class BasicGrid : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// Compared with the lower-cased SortColumns value in SetColumnsSorting; "all" turns on
        /// user sorting with a default sort on the first column.
        /// </summary>
        private const string ALLOW_SORTING_ALL_COLUMNS = "all";
        /// <summary>
        /// Lower-cased SortColumns value meaning no user sorting; handled like an empty value, with
        /// a default sort on the first column.
        /// </summary>
        private const string DO_NOT_ALLOW_SORTING_COLUMNS = "none";

        /// <summary>
        /// Filled lazily by CellHeadersForForcedUpperCaseValueCells; holds lower-case headers, so a
        /// header must be lower-cased before lookup.
        /// </summary>
        private List<string> _cellHeadersForForcedUpperCaseValueCells;
        private RelayCommand _addNewRecordCommand;
        /// <summary>
        /// The view model's IsDirty as it was before the current row edit or insert; restored when
        /// that edit is cancelled in CsvGridView_OnRowEditEnded.
        /// </summary>
        private bool _isDirtyBeforeRowEdit;


        public BasicGrid()
        {
            InitializeComponent();
        }

        /// <summary>
        /// allowEdit only governs row deletion here; the sorting flag is overwritten by
        /// SetColumnsSorting once data loads.
        /// </summary>
        public BasicGrid(bool allowEdit, bool allowSorting) : this()
        {
            csvGridView.CanUserDeleteRows = allowEdit;
            csvGridView.CanUserSortColumns = allowSorting;
        }

        /// <summary>
        /// Lower-case column headers whose edited values are forced to upper case; the list is
        /// built once, on first use.
        /// </summary>
        private List<string> CellHeadersForForcedUpperCaseValueCells
        {
            get
            {
                if (_cellHeadersForForcedUpperCaseValueCells == null)
                {
                    _cellHeadersForForcedUpperCaseValueCells = new List<string>()
                    {
                        "adep",
                        "dest",
                        "alt",
                        "dep",
                        "adeq. apt",
                        "aftnaddr",
                        "airport"
                    };
                }

                return _cellHeadersForForcedUpperCaseValueCells;
            }
        }

        /// <summary>
        /// Zero when the grid or its Items is null; bindings learn of changes only through the
        /// OnPropertyChanged calls after data load and when an item is added.
        /// </summary>
        public int NumberOfRecords => csvGridView?.Items?.Count ?? 0;

        /// <summary>
        /// Double-clicking asks the view model to insert a new row below the selected data item;
        /// without a view model nothing happens.
        /// </summary>
        private void CsvGridView_OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {

            var vm = GetViewModel();
            if (vm == null)
            {
                return;
            }

            vm.InsertNewRowBelowCommand.Execute(vm.SelectedDataItem);
        }

        /// <summary>
        /// Validation is delegated to the view model by header text and new value as a string; on
        /// failure the cell is marked invalid and shows the returned message.
        /// </summary>
        private void CsvGridView_OnCellValidating(object sender, GridViewCellValidatingEventArgs e)
        {
            var vm = GetViewModel();
            if (vm == null)
            {
                return;
            }

            var headerName = e.Cell.Column.Header.ToString();
            var result = vm.ValidateCell(headerName, e.NewValue?.ToString());
            if (result.IsSuccess)
            {
                return;
            }

            e.IsValid = false;
            e.ErrorMessage = result.ErrorMessage;


        }

        /// <summary>
        /// A failed row validation blocks the commit and also marks the view model's data invalid
        /// with the message, which the cancel path below and Escape clear again.
        /// </summary>
        private void CsvGridView_OnRowValidating(object sender, GridViewRowValidatingEventArgs e)
        {
            var vm = GetViewModel();
            if (vm == null)
            {
                return;
            }

            var result = vm.ValidateRow(e.Row);
            if (result.IsSuccess)
            {
                return;
            }

            e.IsValid = false;
            vm.IsDataValid = false;
            vm.ErrorMessage = result.ErrorMessage;


        }

        /// <summary>
        /// A cancel resets validity and error text and restores the dirty flag saved at edit start,
        /// so a cancelled edit of a clean grid leaves it clean. Committed edits of existing rows,
        /// not inserts, are validated again and a failure is recorded on the view model.
        /// </summary>
        private void CsvGridView_OnRowEditEnded(object sender, GridViewRowEditEndedEventArgs e)
        {
            var viewModel = GetViewModel();
            if (viewModel == null)
            {
                return;
            }

            // Edit was canceled, restore IsDirty on view model to its state before the row edit
            if (e.EditAction == GridViewEditAction.Cancel)
            {
                viewModel.IsDataValid = true;
                viewModel.ErrorMessage = string.Empty;
                viewModel.IsDirty = _isDirtyBeforeRowEdit;
                return;
            }

            if (e.EditOperationType == GridViewEditOperationType.Edit)
            {
                var validationResult = viewModel.ValidateRow(e.Row);
                if (validationResult.IsSuccess)
                {
                    return;
                }

                viewModel.IsDataValid = false;
                viewModel.ErrorMessage = validationResult.ErrorMessage;
            }
        }

        /// <summary>
        /// Upper case is enforced while typing, through the editor TextBox's CharacterCasing;
        /// editors that are not a TextBox are left alone.
        /// </summary>
        private void CsvGridView_OnPreparingCellForEdit(object sender, GridViewPreparingCellForEditEventArgs e)
        {
            if (e == null || e.Column == null)
            {
                return;
            }

            var headerName = e.Column.Header.ToString();
            if (!ShouldCellContentBeUpperCase(headerName))
            {
                return;
            }

            var cellTextBox = e.EditingElement as TextBox;
            if (cellTextBox == null)
            {
                return;
            }

            cellTextBox.CharacterCasing = CharacterCasing.Upper;
        }

        /// <summary>
        /// Case-insensitive match: a header such as "ADEP" becomes "adep" and is found in the list.
        /// </summary>
        private bool ShouldCellContentBeUpperCase(string header)
        {
            return CellHeadersForForcedUpperCaseValueCells.Contains(header.ToLowerInvariant());
        }


        /// <summary>
        /// Saves the dirty flag before marking the view model dirty, so a cancelled insert can
        /// restore it; the record count is then announced again for bindings.
        /// </summary>
        private void CsvGridView_OnAddingNewDataItem(object sender, GridViewAddingNewEventArgs e)
        {
            var viewModel = GetViewModel();
            if (viewModel == null)
            {
                return;
            }

            _isDirtyBeforeRowEdit = viewModel.IsDirty;
            viewModel.IsDirty = true;
            OnPropertyChanged(nameof(NumberOfRecords));
        }

        private void CsvGridView_OnDeleted(object sender, GridViewDeletedEventArgs e)
        {
            var viewModel = GetViewModel();
            if (viewModel == null)
            {
                return;
            }

            viewModel.IsDirty = true;
        }

        /// <summary>
        /// Runs before a cell edit: reads the current cell, fills a missing line number, may hide
        /// the line number column, starts a row edit if none is open, and tells the view model
        /// which column is being edited.
        /// </summary>
        private void CsvGridView_OnBeginningEdit(object sender, GridViewBeginningEditRoutedEventArgs e)
        {
            var cellInfo = csvGridView.CurrentCellInfo;
            if (cellInfo == null || cellInfo.Column == null || cellInfo.Column.Header == null)
            {
                return;
            }

            var viewModel = GetViewModel();
            if (viewModel == null)
            {
                return;
            }

            // The dirty flag is captured only at the first cell edit of a row, not when moving
            // between cells of a row already in edit.
            if (csvGridView.RowInEditMode == null)
            {
                _isDirtyBeforeRowEdit = viewModel.IsDirty;
            }

            // Order matters: the line number is filled before the visibility check, which may move
            // the current cell away from the first column.
            CheckLineNumber(viewModel, cellInfo);
            CheckLineNumberColumnVisibility(viewModel, cellInfo);

            if (csvGridView.RowInEditMode == null)
            {
                csvGridView.BeginEdit();
            }
            // Read again because CheckLineNumberColumnVisibility may have moved the current cell
            // to the second column.
            cellInfo = csvGridView.CurrentCellInfo;

            viewModel.SetSelectedDataItemDescription(cellInfo.Column.Header.ToString());


        }

        /// <summary>
        /// When the edited cell is in the first column and the view model says that column should
        /// not be visible, the column is hidden and the current cell moves to Columns[1] of the
        /// same item, which needs at least two columns.
        /// </summary>
        private void CheckLineNumberColumnVisibility(DataEditorItemViewModel vm, GridViewCellInfo currentCellInfo)
        {
            if (vm == null || currentCellInfo == null)
            {
                return;
            }

            var lineNumberColumn = GetLineNumberColumn();
            if (currentCellInfo.Column != lineNumberColumn)
            {
                return;
            }

            var columnIsVisible = vm.IsFirstColumnVisible();
            if (columnIsVisible)
            {
                return;
            }

            var info = new GridViewCellInfo(currentCellInfo.Item, csvGridView.Columns[1]);
            currentCellInfo.Column.IsVisible = columnIsVisible;
            csvGridView.CurrentCellInfo = info;
        }

        /// <summary>
        /// Gives a row whose first cell is null or DBNull the data set's highest line number plus
        /// one, e.g. 42 when the largest is 41; items that are not a DataRowView are skipped.
        /// </summary>
        private void CheckLineNumber(DataEditorItemViewModel vm, GridViewCellInfo gridViewCellInfo)
        {
            if (vm == null)
            {
                return;
            }

            var dataSet = vm.DataSet;
            if (dataSet == null)
            {
                return;
            }

            var rowView = gridViewCellInfo.Item as DataRowView;
            var row = rowView?.Row;
            if (row == null)
            {
                return;
            }

            var lineNumberCellValue = row[0];
            if (lineNumberCellValue == null || lineNumberCellValue == DBNull.Value)
            {
                row[0] = dataSet.GetMaxLineNumberFromDataSet() + 1;
            }

        }

        /// <summary>
        /// The first grid column is treated as the line number column; null when the grid has no
        /// columns.
        /// </summary>
        private GridViewColumn GetLineNumberColumn()
        {
            if (csvGridView == null || csvGridView.Columns == null || csvGridView.Columns.Count == 0)
            {
                return null;
            }

            return csvGridView.Columns[0];
        }

        /// <summary>
        /// Once data is loaded and a data set exists, announces the record count again, then
        /// applies column visibility and sorting.
        /// </summary>
        private void CsvGridView_OnDataLoaded(object sender, EventArgs e)
        {
            if (csvGridView == null)
            {
                return;
            }

            var item = GetViewModel();
            if (item == null)
            {
                return;
            }

            if (item.DataSet == null)
            {
                return;
            }

            OnPropertyChanged(nameof(NumberOfRecords));
            SetColumnsVisibility();
            SetColumnsSorting();
        }


        /// <summary>
        /// A changed value marks the view model dirty; the cell is validated again and
        /// SaveDataCommand is told to re-check whether it can run.
        /// </summary>
        private void CsvGridView_OnCellEditEnded(object sender, GridViewCellEditEndedEventArgs e)
        {
            if (e == null)
            {
                return;
            }

            var viewModel = GetViewModel();
            if (viewModel == null)
            {
                return;
            }
            if (!e.OldData.Equals(e.NewData))
            {
                viewModel.IsDirty = true;
            }

            var headerName = e.Cell.Column.Header.ToString();

            viewModel.ValidateCell(headerName, e.NewData?.ToString());
            viewModel.SaveDataCommand.RaiseCanExecuteChanged();

        }

        /// <summary>
        /// Right-click replaces the selection with just the row under the pointer; a click outside
        /// any row does nothing.
        /// </summary>
        private void CsvGridView_OnMouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            var row = (e.OriginalSource as FrameworkElement).ParentOfType<GridViewRow>();
            if (row == null)
            {
                return;
            }

            var rowView = (DataRowView)row.Item;
            csvGridView.SelectedItems.Clear();
            csvGridView.SelectedItems.Add(rowView);
        }

        #region Commands

        #region AddNewRecordCommand

        /// <summary>
        /// Created once, on first access; it can run only while a view model exists and allows
        /// editing.
        /// </summary>
        public RelayCommand AddNewRecordCommand
        {
            get { return _addNewRecordCommand ?? (_addNewRecordCommand = new RelayCommand(AddNewRecord, AddNewRecord_CanExecute)); }
        }

        private bool AddNewRecord_CanExecute()
        {
            var viewModel = GetViewModel();
            return viewModel != null && viewModel.AllowEdit;
        }

        /// <summary>
        /// Starts an insert in the grid, then scrolls to the bottom.
        /// </summary>
        private void AddNewRecord()
        {
            csvGridView.BeginInsert();
            ScrollGridToBottom();
        }

        private void ScrollGridToBottom()
        {
            // The scroll viewer is found in the grid's visual tree; if it is absent, nothing
            // scrolls.
            var scrollViewer = csvGridView.ChildrenOfType<GridViewScrollViewer>().FirstOrDefault();
            scrollViewer?.ScrollToBottom();
        }
        #endregion

        /// <summary>
        /// Reads the data set's SortColumns: an empty value or "none" (any casing) sorts by the
        /// first data set column with user sorting off; "all" sorts the same way but lets users
        /// sort; any other text, e.g. "Name", becomes the only descriptor added and user sorting
        /// stays off. Exceptions, such as First() on an empty column list, are logged at debug
        /// level.
        /// </summary>
        private void SetColumnsSorting()
        {
            var viewModel = GetViewModel();
            if (viewModel == null)
            {
                return;
            }

            GetLogger().Debug($"Setting column sorting: {viewModel.DataSet?.DataTable?.TableName}");
            try
            {
                var sortDescriptor = new Telerik.Windows.Data.SortDescriptor()
                {
                    Member = viewModel.DataSet.ColumnNames.First()
                };
                csvGridView.CanUserSortColumns = false;
                if (string.IsNullOrEmpty(viewModel.DataSet.SortColumns)
                    || viewModel.DataSet.SortColumns.ToLowerInvariant() == DO_NOT_ALLOW_SORTING_COLUMNS)
                {
                    csvGridView.SortDescriptors.Add(sortDescriptor);
                    return;

                }

                if (viewModel.DataSet.SortColumns.ToLowerInvariant() == ALLOW_SORTING_ALL_COLUMNS)
                {
                    // allow sorting on all columns
                    csvGridView.SortDescriptors.Add(sortDescriptor);
                    csvGridView.CanUserSortColumns = true;
                    return;
                }

                // allow sorting on column given
                if (!string.IsNullOrEmpty(viewModel.DataSet.SortColumns))
                {
                    var sortDescriptorSortColumns = new Telerik.Windows.Data.SortDescriptor()
                    {
                        Member = viewModel.DataSet.SortColumns
                    };
                    csvGridView.SortDescriptors.Add(sortDescriptorSortColumns);
                }
            }
            catch (Exception ex)
            {
                GetLogger().Debug($"Error setting column sorting: {ex}");
            }
        }

        /// <summary>
        /// Only hides the columns the data set marks hidden; no column is made visible again here.
        /// </summary>
        private void SetColumnsVisibility()
        {
            var viewModel = GetViewModel();
            if (viewModel == null)
            {
                return;
            }

            foreach (var x in csvGridView.Columns)
            {
                if (viewModel.DataSet.IsColumnHidden(x.Header.ToString()))
                {
                    x.IsVisible = false;
                }
            }
        }

        /// <summary>
        /// Ctrl+S runs the save command; Escape clears both the save result and the error message.
        /// The two checks are independent.
        /// </summary>
        void UIElement_OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.S
                && (Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
            {
                SaveData();
            }

            if (e.Key == Key.Escape)
            {
                ClearSaveResult();
                ClearErrorMessage();
            }

        }

        private void ClearSaveResult()
        {
            var vm = GetViewModel();
            if (vm == null)
            {
                return;
            }

            // An already empty save result is left untouched.
            if (string.IsNullOrEmpty(vm.SaveResult))
            {
                return;
            }

            vm.SaveResult = string.Empty;
        }

        private void ClearErrorMessage()
        {
            var vm = GetViewModel();
            if (vm == null)
            {
                return;
            }

            // An already empty error message is left untouched.
            if (string.IsNullOrEmpty(vm.ErrorMessage))
            {
                return;
            }

            vm.ErrorMessage = string.Empty;
        }

        /// <summary>
        /// Does nothing when there is no view model or no SaveDataCommand.
        /// </summary>
        private void SaveData()
        {
            var vm = GetViewModel();
            if (vm == null)
            {
                return;
            }

            if (vm.SaveDataCommand == null)
            {
                return;
            }

            vm.SaveDataCommand.Execute(null);
        }

        /// <summary>
        /// Every handler fetches the view model from DataContext anew, so a change of DataContext
        /// is followed; the result is null when the context is of another type.
        /// </summary>
        private DataEditorItemViewModel GetViewModel()
        {
            return DataContext as DataEditorItemViewModel;
        }
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the name when the method is called from a property; the calls
        /// in this class pass it explicitly.
        /// </summary>
        protected virtual void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Asks for a target file, starting in the last used export directory, writes the grid as
        /// ExcelML with column headers and footers (FileMode.Create overwrites an existing file),
        /// then remembers that directory. Cancelling the dialog changes nothing.
        /// </summary>
        private void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
            var saveFileDialog = new SaveFileDialog()
            {
                InitialDirectory = GetInitialFileDirectory(),
                Title = Strings.DataEditor_ExportData_SelectExportFileNameTitle,
                CheckFileExists = false,
                Filter = @"XML Document|*.xml"
            };

            var result = saveFileDialog.ShowDialog();
            if (!result.HasValue || !result.Value)
            {
                return;
            }

            string fileName = saveFileDialog.FileName;

            using (FileStream fileStream = new FileStream(fileName, FileMode.Create))
            {
                GridViewExportOptions exportOptions = new GridViewExportOptions();
                exportOptions.Format = ExportFormat.ExcelML;
                exportOptions.ShowColumnHeaders = true;
                exportOptions.ShowColumnFooters = true;
                exportOptions.ShowGroupFooters = false;

                csvGridView.Export(fileStream, exportOptions);
            }

            SaveLastUsedDataEditorExportDirectory(fileName);
        }

        /// <summary>
        /// Stores the export directory as plain text in the file named by LastUsedSettingsHelper;
        /// failures are only logged, so the export itself does not fail because of them.
        /// </summary>
        private void SaveLastUsedDataEditorExportDirectory(string fileName)
        {
            try
            {
                string directory = Path.GetDirectoryName(fileName);
                if (!Directory.Exists(directory))
                {
                    return;
                }

                File.WriteAllText(LastUsedSettingsHelper.GetLastUsedDataEditorExportDirectoryFileName(true), directory);

            }
            catch (Exception ex)
            {
                GetLogger().Debug($"Error saving last used Data Editor Export directory: {ex}");
            }
        }

        /// <summary>
        /// Falls back to My Documents when no directory was remembered or the remembered one no
        /// longer exists.
        /// </summary>
        private string GetInitialFileDirectory()
        {
            var lastUsedDir = GetLastUsedDataEditorExportDirectory();
            if (!string.IsNullOrEmpty(lastUsedDir))
            {
                return lastUsedDir;
            }

            return Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments);
        }

        /// <summary>
        /// Returns null when the settings file is missing or unreadable or the stored directory no
        /// longer exists; errors are logged at debug level.
        /// </summary>
        private string GetLastUsedDataEditorExportDirectory()
        {
            try
            {
                string directory = File.ReadAllText(LastUsedSettingsHelper.GetLastUsedDataEditorExportDirectoryFileName(true));
                return Directory.Exists(directory) ? directory : null;
            }
            catch (Exception ex)
            {
                GetLogger().Debug($"Error getting last used Data Editor Export directory: {ex}");
            }

            return null;
        }

        private ASLog GetLogger()
        {
            return ASLogManager.Instance.GetLogger(typeof(BasicGrid));
        }
    }

    /// <summary>
    /// Event data carrying the DataRow passed at construction.
    /// </summary>
    internal class RowInsertedEventArgs : EventArgs
    {
        public RowInsertedEventArgs(DataRow insertedRow)
        {
            InsertedRow = insertedRow;
        }

        internal DataRow InsertedRow { get; set; }
    }
}
