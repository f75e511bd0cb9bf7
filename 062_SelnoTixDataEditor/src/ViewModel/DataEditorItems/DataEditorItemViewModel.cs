/*
 * Base view model for one editable data tab. Subclasses supply ReadData; this class loads the
 * resulting data set on a background task, exposes its rows to the grid, and runs insert, move,
 * validate and save commands against it. Inserts and moves set IsDirty. SaveDataCommand is enabled
 * only when editing is allowed, the data is dirty and the latest cell validation passed. Cell
 * validation maps a column header to its position in ColumnNames and uses that position to index
 * the ValidationRules and ColumnDescriptions lists.
 */
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Controls;
using SelnoTix.DataEditor.DataReader;
using SelnoTix.DataEditor.DataSaver;
using SelnoTix.DataEditor.View;
using SelnoTix.DataEditor.ViewModel.Validation;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASRoute;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using GalaSoft.MvvmLight.Command;
using Telerik.Windows.Controls.GridView;

namespace SelnoTix.DataEditor.ViewModel.DataEditorItems
{
    public abstract class DataEditorItemViewModel : ASViewModelBase
    {
        private ObservableCollection<DataRow> _dataRows;
        private IPPS8DataSet _dataSet;
        private string _selectedDataItemDescription;
        private bool _isDataValid;
        private string _errorMessage;
        private string _saveResult;
        private bool _isBusy;
        private string _busyContent;

        /// <summary>
        /// The validation factory is built once, here. If building it fails, it stays null and
        /// ValidateCell then accepts every value. IsDataValid starts true so that validity does not
        /// block the first save.
        /// </summary>
        public DataEditorItemViewModel(DataEditorItemSpecification specification)
        {
            Specification = specification;
            ValidationRulesFactory = CreateValidationRulesFactory();
            IsDataValid = true;
        }

        private ValidationRulesFactory CreateValidationRulesFactory()
        {
            try
            {
                // Airport and navigation data are fetched for the current UTC time. Any exception
                // is logged as a warning and leads to a null factory.
                var airport = AirportManager.GetInstance(DateTime.UtcNow, Specification.User);
                var navData = NavigationDataManagerAccessor.Instance(DateTime.UtcNow, true);

                return new ValidationRulesFactory(airport, navData);
            }
            catch (Exception ex)
            {
                GetLogger().Warning($"Error creating Validation Rules Factory: {ex}");
            }

            return null;
        }
        protected DataEditorItemSpecification Specification { get; }
        public string Header { get; set; }
        /// <summary>
        /// The view shown for this tab; this class only holds it.
        /// </summary>
        public UserControl Content { get; set; }

        public ObservableCollection<DataRow> DataRows
        {
            get => _dataRows;
            set
            {
                _dataRows = value;
                RaisePropertyChanged(nameof(DataRows));
            }
        }

        public IPPS8DataSet DataSet
        {
            get => _dataSet;
            set
            {
                _dataSet = value;
                RaisePropertyChanged(nameof(DataSet));
            }
        }

        public string SelectedDataItemDescription
        {
            get => _selectedDataItemDescription;
            set
            {
                _selectedDataItemDescription = value;
                RaisePropertyChanged(nameof(SelectedDataItemDescription));
            }
        }

        /// <summary>
        /// Plain auto-property with no change notification. Inserts and moves set it, and a save
        /// that ends with an empty ErrorMessage clears it.
        /// </summary>
        public bool IsDirty { get; set; }

        public bool IsDataValid
        {
            get => _isDataValid;
            set
            {
                _isDataValid = value;
                RaisePropertyChanged(nameof(IsDataValid));
                // Save availability depends on validity, so the save command is told to re-query
                // CanExecute on every change. Reading SaveDataCommand here creates the command if
                // it does not exist yet.
                SaveDataCommand.RaiseCanExecuteChanged();
            }
        }

        public string ErrorMessage
        {
            get => _errorMessage;
            set
            {
                _errorMessage = value; 
                RaisePropertyChanged(nameof(ErrorMessage));
            }
        }

        public string SaveResult
        {
            get => _saveResult;
            set
            {
                _saveResult = value;
                RaisePropertyChanged(nameof(SaveResult));
            }
        }

        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                _isBusy = value;
                RaisePropertyChanged(nameof(IsBusy));
            }
        }

        public string BusyContent
        {
            get => _busyContent;
            set
            {
                _busyContent = value;
                RaisePropertyChanged(nameof(BusyContent));
            }
        }

        public SeverityLevel SaveResultSeverityLevel => SeverityLevel.Normal;
        public SeverityLevel ErrorSeverityLevel => SeverityLevel.Critical;
        /// <summary>
        /// The grid's new-row placeholder appears at the bottom only when editing is allowed;
        /// otherwise it is hidden.
        /// </summary>
        public GridViewNewRowPosition AddNewRowPosition => AllowEdit ? GridViewNewRowPosition.Bottom : GridViewNewRowPosition.None;
        public bool AllowEdit => Specification != null && Specification.AllowEdit;

        /// <summary>
        /// Inserting is allowed only for unsorted data, meaning SortColumns is null, empty or
        /// "none" in any letter case. "all" or any column list disables it; for example,
        /// SortColumns "NAME" gives false.
        /// </summary>
        public bool AllowInsertingRow
        {
            get
            {
                if (DataSet == null)
                {
                    return false;
                }

                var sortColumns = DataSet.SortColumns;

                if (string.IsNullOrEmpty(sortColumns) || sortColumns.ToLowerInvariant() == "none")
                {
                    return true;
                }

                if (sortColumns.ToLowerInvariant() == "all")
                {
                    return false;
                }

                return false;
            }
        }

        /// <summary>
        /// Same rule as AllowInsertingRow: rows can be reordered only when no sort columns are
        /// declared.
        /// </summary>
        public bool AllowMovingRows
        {
            get
            {
                if (DataSet == null)
                {
                    return false;
                }

                var sortColumns = DataSet.SortColumns;

                if (string.IsNullOrEmpty(sortColumns) || sortColumns.ToLowerInvariant() == "none")
                {
                    return true;
                }

                if (sortColumns.ToLowerInvariant() == "all")
                {
                    return false;
                }

                return false;
            }
        }

        /// <summary>
        /// Null guards let the grid query CanExecute before a row is selected or any data is
        /// loaded. Otherwise the decision is left to the data set.
        /// </summary>
        private bool CanMoveRowUp(DataRowView row)
        {
            if (row == null || DataSet == null)
            {
                return false;
            }

            return DataSet.CanMoveRowUp(row.Row);
        }

        private bool CanMoveRowDown(DataRowView row)
        {
            if (row == null || DataSet == null)
            {
                return false;
            }

            return DataSet.CanMoveRowDown(row.Row);
        }

        private ValidationRulesFactory ValidationRulesFactory { get; }
        private DataRowView _selectedDataItem;
        public DataRowView SelectedDataItem
        {
            get =>_selectedDataItem;
            set
            {
                _selectedDataItem = value;
                RaisePropertyChanged(nameof(SelectedDataItem));
            }
        }
        /// <summary>
        /// "routes.csv" marked read-only becomes "ROUTES (ReadOnly)". Upper-casing first means
        /// ".csv" in any letter case is removed, wherever it occurs in the name.
        /// </summary>
        protected string GetHeader(string fileName, bool isReadOnly)
        {
            var header = fileName.ToUpperInvariant().Replace(".CSV", "");

            if (isReadOnly)
            {
                header += " (ReadOnly)";
            }

            return header;
        }
        #region relay commands

        private RelayCommand<DataRowView> _insertNewRowCommand;
        public RelayCommand<DataRowView> InsertNewRowCommand
        {
            get
            {
                // Each command is created on first access and then reused, so CanExecute
                // re-queries always reach the instance the view is bound to.
                return _insertNewRowCommand ?? (_insertNewRowCommand = new RelayCommand<DataRowView>(InsertNewRecord, InsertNewRecord_CanExecute));
            }
        }

        private bool InsertNewRecord_CanExecute(DataRowView row)
        {
            return row != null && AllowInsertingRow;
        }

        /// <summary>
        /// Any exception from the data set is reported through ErrorMessage. IsDirty and
        /// RowInserted happen only after a successful insert.
        /// </summary>
        private void InsertNewRecord(DataRowView row)
        {
            try
            {
                if (row == null)
                {
                    return;
                }

                // The data set creates the row and returns it; that returned row is what
                // RowInserted subscribers receive.
                var insertedRow = DataSet.InsertRow(row.Row);
                IsDirty = true;
                OnRowInserted(insertedRow);
            }
            catch (Exception ex)
            {
                ErrorMessage = $"Error inserting row: {ex.Message}";
                GetLogger().Info($"{ErrorMessage}{ex}");
            }
        }

        private RelayCommand<DataRowView> _insertNewRowBelowCommand;
        public RelayCommand<DataRowView> InsertNewRowBelowCommand => _insertNewRowBelowCommand ?? (_insertNewRowBelowCommand = new RelayCommand<DataRowView>(InsertNewRecordBelow, InsertNewRecordBelow_CanExecute));

        private bool InsertNewRecordBelow_CanExecute(DataRowView row)
        {
            return row != null && AllowInsertingRow;
        }

        private void InsertNewRecordBelow(DataRowView row)
        {
            try
            {
                if (row == null)
                {
                    return;
                }

                var insertedRow = DataSet.InsertRowBelow(row.Row);
                IsDirty = true;

                OnRowInserted(insertedRow);
            }
            catch (Exception ex)
            {
                ErrorMessage = $"Error inserting row below: {ex.Message}";
                GetLogger().Info($"{ErrorMessage}{ex}");
            }
        }
        /// <summary>
        /// Raised after each successful insert, from either insert command, carrying the new
        /// DataRow.
        /// </summary>
        internal event EventHandler<RowInsertedEventArgs> RowInserted;
        private void OnRowInserted(DataRow insertedRow)
        {
            RowInserted?.Invoke(this, new RowInsertedEventArgs(insertedRow));
        }

        private RelayCommand<DataRowView> _moveRowUpCommand;
        public RelayCommand<DataRowView> MoveRowUpCommand => _moveRowUpCommand ?? (_moveRowUpCommand = new RelayCommand<DataRowView>(MoveRowUp, MoveRowUp_CanExecute));

        private bool MoveRowUp_CanExecute(DataRowView row)
        {
            return row != null && AllowMovingRows && CanMoveRowUp(row);
        }

        /// <summary>
        /// IsDirty is set only when the data set reports that the move happened; a refused move
        /// leaves the flag unchanged.
        /// </summary>
        private void MoveRowUp(DataRowView row)
        {
            if(row == null || DataSet == null)
            {
                return;
            }

            var moveSuccessful = DataSet.MoveRowUp(row.Row);

            if (moveSuccessful == false)
            {
                return;
            }

            IsDirty = true;
        }

        private RelayCommand<DataRowView> _moveRowDownCommand;
        public RelayCommand<DataRowView> MoveRowDownCommand => _moveRowDownCommand ?? (_moveRowDownCommand = new RelayCommand<DataRowView>(MoveRowDown, MoveRowDown_CanExecute));
        
        private bool MoveRowDown_CanExecute(DataRowView row)
        {
            return row != null && AllowMovingRows && CanMoveRowDown(row);
        }

        private void MoveRowDown(DataRowView row)
        {
            if (row == null || DataSet == null)
            {
                return;
            }

            var moveSuccessful = DataSet.MoveRowDown(row.Row);

            if (moveSuccessful == false)
            {
                return;
            }

            IsDirty = true;
        }
        #endregion


        /// <summary>
        /// Callers cannot await an async void method, so every exception is caught here. Old
        /// messages are cleared and the busy indicator is shown before the work starts. The
        /// indicator is hidden in finally, whatever the outcome.
        /// </summary>
        public async void LoadData()
        {
            ClearErrorMessage();
            ClearSaveResult();
            SetBusyStatus(true, Strings.DataEditorLoadingDataBusyContent);
            try
            {
                await LoadData_Async();
            }
            catch (Exception ex)
            {
                ErrorMessage = $"Error loading data: {ex.Message}";
                GetLogger().Info($"{ErrorMessage}{Environment.NewLine}{ex}");
            }
            finally
            {
                SetBusyStatus(false, string.Empty);
            }
        }
        /// <summary>
        /// ReadData runs on a thread-pool thread, so subclass implementations run off the UI
        /// thread. Errors are caught inside the task itself.
        /// </summary>
        private Task LoadData_Async()
        {
            return Task.Run(() =>
            {
                try
                {
                    // If ReadData throws, DataSet keeps its previous value. If ReadData returns
                    // null, DataSet becomes null and the next line throws into the catch.
                    DataSet = ReadData();
                    // DataRows is replaced with a new collection, not refilled, so bindings see a
                    // single property change.
                    DataRows = new ObservableCollection<DataRow>(DataSet.GetData(false).ToList());
                }
                catch (Exception ex)
                {
                    ErrorMessage = $"Error loading data: {ex.Message}";
                    GetLogger().Info($"{ErrorMessage}{Environment.NewLine}{ex}");
                }
            });
            
        }

        protected abstract IPPS8DataSet ReadData();
        /// <summary>
        /// Old errors are cleared first because finally treats an empty ErrorMessage as the sign
        /// that the save succeeded.
        /// </summary>
        private async void SaveData()
        {
            ClearErrorMessage();
            SetBusyStatus(true, Strings.DataEditorSavingDataBusyContent );
            
            try
            {
                await SaveData_Async();
            }
            catch (Exception ex)
            {
                ErrorMessage = $"Error saving file: {Specification?.FileName?.Path}{Environment.NewLine}{ex.Message}";
                GetLogger().Info($"{ErrorMessage}{Environment.NewLine}{ex}");
            }
            finally
            {
                SetBusyStatus(false, string.Empty);
                // Reset in finally, but only when no error was reported, so a failed save can be retried.
                if (string.IsNullOrEmpty(ErrorMessage))
                {
                    IsDirty = false;
                }
            }
        }

        /// <summary>
        /// Failures are caught inside the task and written to ErrorMessage, which SaveData checks
        /// before clearing IsDirty.
        /// </summary>
        private Task SaveData_Async()
        {
            return Task.Run(() =>
            {

                try
                {
                    var saver = new CsvFileSaver();
                    // Writes the data set's current rows to the specification's file, replacing
                    // that file's content.
                    saver.SaveData(DataSet, Specification.FileName);
                    SaveResult = "Data successfully saved";
                }
                catch (Exception ex)
                {
                    ErrorMessage = $"Error saving file: {Specification?.FileName?.Path}{Environment.NewLine}{ex.Message}";
                    GetLogger().Info($"{ErrorMessage}{Environment.NewLine}{ex}");
                }
            });
        }
        /// <summary>
        /// Requires a non-null Specification, and all three conditions must hold; an edited row
        /// with an invalid cell keeps Save disabled.
        /// </summary>
        private bool SaveData_CanExecute()
        {
            return Specification.AllowEdit && IsDirty && IsDataValid;
        }

        private RelayCommand _saveDataCommand;
        public RelayCommand SaveDataCommand => _saveDataCommand ?? (_saveDataCommand = new RelayCommand(SaveData, SaveData_CanExecute));

        private RelayCommand _hideSaveResultCommand;
        public RelayCommand HideSaveResultCommand => _hideSaveResultCommand ?? (_hideSaveResultCommand = new RelayCommand(HideSaveResult, HideSaveResult_CanExecute));


        /// <summary>
        /// Blanking the text also makes HideSaveResult_CanExecute false, so the command disables
        /// itself.
        /// </summary>
        private void HideSaveResult()
        {
            SaveResult = string.Empty;
        }

        private bool HideSaveResult_CanExecute()
        {
            return !string.IsNullOrEmpty(SaveResult);
        }

        private RelayCommand _hideErrorMessageCommand;
        public RelayCommand HideErrorMessageCommand => _hideErrorMessageCommand ?? (_hideErrorMessageCommand = new RelayCommand(HideErrorMessage, HideErrorMessage_CanExecute));


        /// <summary>
        /// Blanking the text also makes HideErrorMessage_CanExecute false.
        /// </summary>
        private void HideErrorMessage()
        {
            ErrorMessage = string.Empty;
        }

        private bool HideErrorMessage_CanExecute()
        {
            return !string.IsNullOrEmpty(ErrorMessage);
        }

        private ASLog GetLogger()
        {
            return ASLogManager.Instance.GetLogger(typeof(DataEditorItemViewModel));
        }


        private void ClearErrorMessage()
        {
            ErrorMessage = string.Empty;
        }
        private void ClearSaveResult()
        {
            SaveResult = string.Empty;
        }
        private void SetBusyStatus(bool busyStatus, string busyContent)
        {
            IsBusy = busyStatus;
            BusyContent = busyContent;
        }

        /// <summary>
        /// Looks the header up in ColumnNames and shows the description at the same position. An
        /// unknown header, or mismatched visible names and descriptions, gives an empty
        /// description.
        /// </summary>
        public void SetSelectedDataItemDescription(string columnHeader)
        {
            if (string.IsNullOrEmpty(columnHeader))
            {
                return;
            }

            var index = GetColumnIndex(columnHeader);

            SelectedDataItemDescription = GetDataItemDescription(index);
        }

        /// <summary>
        /// Any out-of-range index, including -1, yields an empty string; index 5 with three
        /// descriptions returns "".
        /// </summary>
        private string GetDataItemDescription(int index)
        {
            if (DataSet == null ||
                DataSet.ColumnDescriptions == null ||
                !DataSet.ColumnDescriptions.Any())
            {
                return string.Empty;
            }

            if (index < 0 || index > DataSet.ColumnDescriptions.Count - 1)
            {
                return string.Empty;
            }

            return DataSet.ColumnDescriptions[index];
        }
        /// <summary>
        /// IsDataValid is set false before checking and set back to true only on success, so it
        /// reflects the most recent cell checked. One failing cell disables saving until a later
        /// check passes.
        /// </summary>
        public DataEditorValidationResult ValidateCell(string columnHeader, string cellValue)
        {
            var validationResult = CreateSuccessfulValidationResult();

            IsDataValid = false;

            if (string.IsNullOrEmpty(columnHeader))
            {
                return validationResult;
            }

            var index = GetColumnIndex(columnHeader);

            // Calls the index-based overload; an unknown header gives -1, which that overload
            // treats as valid.
            validationResult = ValidateCell(index, cellValue);

            if (validationResult.IsSuccess)
            {
                IsDataValid = true;
            }

            return validationResult;
        }
        /// <summary>
        /// Missing data, factory or rules, an empty value, or a column beyond the rules list all
        /// count as valid. Otherwise the factory expands the column's rule string into rules, and
        /// the first failing result is returned. An exception becomes a failed result and also sets
        /// ErrorMessage.
        /// </summary>
        private DataEditorValidationResult ValidateCell(int columnindex, string cellValue)
        {
            try
            {
                if (DataSet == null ||
                    ValidationRulesFactory == null ||
                    DataSet.ValidationRules == null ||
                    !DataSet.ValidationRules.Any() ||
                    string.IsNullOrEmpty(cellValue))
                {
                    return CreateSuccessfulValidationResult();
                }

                if (columnindex < 0 || columnindex > DataSet.ValidationRules.Count - 1)
                {
                    return CreateSuccessfulValidationResult();
                }

                var rule = DataSet.ValidationRules[columnindex];

                // Select is lazy, so FirstOrDefault stops running rules once one fails; the rules
                // after it are not evaluated. A null result counts as a pass.
                var results = ValidationRulesFactory.GetValidationRules(rule).Select(validationRule => validationRule.Validate(cellValue));

                var firstInvalidResult = results.Where(result => result != null && result.IsSuccess == false).FirstOrDefault();

                if (firstInvalidResult != null)
                {
                    return firstInvalidResult;
                }

                return CreateSuccessfulValidationResult();
            }
            catch (Exception ex)
            {
                GetLogger().Warning($"Error validating cell: {ex}");
                ErrorMessage = ex.Message;
                return CreateErrorValidationResult(ex.Message);
            }
        }
        /// <summary>
        /// A row fails only when every cell is empty. A null row, or a row with no cells, passes.
        /// </summary>
        public DataEditorValidationResult ValidateRow(GridViewRowItem rowItem)
        {
            if (rowItem == null || !rowItem.Cells.Any())
            {
                return CreateSuccessfulValidationResult();
            }
                        
            if (rowItem.Cells.All(c => CellIsEmpty(c)))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_RowIsInvalidAllCellsEmpty);
            }

            return CreateSuccessfulValidationResult();
        }

        private DataEditorValidationResult CreateSuccessfulValidationResult()
        {
            return new DataEditorValidationResult()
            {
                IsSuccess = true,
                ErrorMessage = string.Empty
            };
        }

        private DataEditorValidationResult CreateErrorValidationResult(string message)
        {
            return new DataEditorValidationResult()
            {
                IsSuccess = false,
                ErrorMessage = message
            };
        }

        /// <summary>
        /// A null cell, or a cell that is not a GridViewCell, counts as empty. A non-string value
        /// is empty only when null, so a numeric 0 counts as filled.
        /// </summary>
        private bool CellIsEmpty(GridViewCellBase cell)
        {
            if (cell == null)
            {
                return true;
            }

            var gridViewCell = cell as GridViewCell;

            if (gridViewCell == null)
            {
                return true;
            }

            if (gridViewCell.Value == null)
            {
                return true;
            }

            return gridViewCell.Value is string && string.IsNullOrEmpty(gridViewCell.Value as string);
        }
        /// <summary>
        /// Returns the position in the full ColumnNames list, including any line-number column,
        /// using an exact, case-sensitive match. Header "B" in [No, A, B] gives 2. Returns -1 when
        /// data is missing or when the visible name and description counts differ.
        /// </summary>
        private int GetColumnIndex(string columnHeader)
        {
            if (DataSet == null || DataSet.ColumnNames == null || !DataSet.ColumnNames.Any() || DataSet.ColumnDescriptions == null || !DataSet.ColumnDescriptions.Any() || DataSet.VisibleColumnNames.Count() != DataSet.VisibleColumnDescriptions.Count())
            {
                return -1;
            }

            int index = 0;

            foreach (var columnname in DataSet.ColumnNames)
            {
                if (columnname == columnHeader)
                {
                    return index;
                }

                index++;
            }

            return -1;
        }

        /// <summary>
        /// Requires a loaded DataSet; the first column is hidden when it holds line numbers.
        /// </summary>
        public bool IsFirstColumnVisible()
        {
            return !DataSet.FirstColumnIsLineNumber;
        }
    }
}
