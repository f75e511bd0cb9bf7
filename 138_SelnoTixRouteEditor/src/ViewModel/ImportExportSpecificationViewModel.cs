/*
 * Backs a dialog for editing a route import or export specification: file format, delimiters, date
 * and number formatting, and the order of its fields. Most properties read from and write straight
 * through to the wrapped ImportExportSpecification, returning fixed defaults when it is null.
 * Commands forward to replaceable actions, and the default Save As and Select actions open file
 * dialogs and then save through or load from the repository. Loading swaps the wrapped
 * specification, moves the FieldsChanged subscription to it, re-raises every bound property and
 * then raises SpecificationAdded and SpecificationChanged. Field reordering swaps Id values
 * between neighbouring fields and re-raises Fields so the view re-sorts.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using SelnoTix.Domain.ASRoute.Entity;
using EnumUtilities;
using GalaSoft.MvvmLight.Command;
using Microsoft.Win32;
using RouteImportExportUtility;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.RouteEditor.ViewModel
{
    /// <summary>
    /// The wrapped specification can be replaced after construction by LoadSpecification, so every
    /// member reads ImportExportSpecification at call time rather than caching values from it.
    /// </summary>
    public class ImportExportSpecificationViewModel : ASViewModelBase
    {
        /// <summary>
        /// Destination field names come from a fresh ClsRouteListItem in the constructor. The
        /// setter raises a change, so assigning a new list later updates bindings.
        /// </summary>
        private IEnumerable<string> _destinationFieldNames;
        /// <summary>
        /// Lazily built cache of data type names, filled on first read of DataTypes and never
        /// rebuilt.
        /// </summary>
        private IEnumerable<string> _dataTypes;
        /// <summary>
        /// Fallback type that is only reported when the specification is neither an
        /// ExportSpecification nor an ImportSpecification. The ImportExportType getter overwrites
        /// it whenever the concrete type decides.
        /// </summary>
        private ImportExportType _importExportType;
        private RelayCommand _okCommand;
        private RelayCommand _cancelCommand;
        private RelayCommand _saveAsCommand;
        private RelayCommand _selectSpecificationCommand;
        public RelayCommand _moveFieldUpCommand;
        public RelayCommand _moveFieldDownCommand;

        /// <summary>
        /// Raised at the end of every LoadSpecification, including when the repository returned
        /// null.
        /// </summary>
        public event System.EventHandler SpecificationChanged;
        /// <summary>
        /// Raised from LoadSpecification only when a non-null specification was loaded, carrying
        /// that specification in the event args.
        /// </summary>
        public event ImportExportSpecificationAddedEventHandler SpecificationAdded;
        public event System.EventHandler SpecificationSaved;

        /// <summary>
        /// The privately settable backing object for almost every bound property. It may be null,
        /// in which case getters fall back to defaults and most setters throw.
        /// </summary>
        public ImportExportSpecificationBase ImportExportSpecification { get; private set; }

        private IImportExportSpecificationRepository Repository { get; }

        public ImportExportSpecificationSettings ImportExportSpecificationSettings { get; }

        /// <summary>
        /// The specification may be null. The repository is only used by the file actions, and the
        /// settings only pick the initial dialog folder.
        /// </summary>
        public ImportExportSpecificationViewModel(ImportExportSpecificationBase importExportSpecification,
            IImportExportSpecificationRepository repository, ImportExportSpecificationSettings importExportSpecificationSettings)
        {
            // Field names are read from a new, empty ClsRouteListItem, so the list does not depend
            // on the specification passed in.
            DestinationFieldNames =
                ImportExportFieldHelper.GetDestinationFieldNames(new ClsRouteListItem());
            ImportExportSpecification = importExportSpecification;
            // Subscribes before anything else reads Fields, so later Start or Id edits on the
            // specification's fields refresh the sorted list.
            RegisterImportExportSpecificationEvents(ImportExportSpecification);

            Repository = repository;
            ImportExportSpecificationSettings = importExportSpecificationSettings;

            // The defaults are ordinary delegates stored in settable properties. Code that assigns
            // SaveAsAction or SelectSpecificationAction later replaces the dialog behaviour,
            // because the commands invoke whatever is stored at execute time.
            SaveAsAction = CreateDefaultSaveAsAction();
            SelectSpecificationAction = CreateDefaultSelectSpecificationAction();
        }

        /// <summary>
        /// The null guard lets the constructor and LoadSpecification pass a missing specification
        /// without failing.
        /// </summary>
        private void RegisterImportExportSpecificationEvents(ImportExportSpecificationBase importExportSpecification)
        {
            if (importExportSpecification == null)
                return;

            importExportSpecification.FieldsChanged += ImportExportSpecificationFieldsChanged;
        }

        /// <summary>
        /// Fields is sorted by Start and then Id, so only changes to those two keys need to
        /// re-raise it.
        /// </summary>
        private void ImportExportSpecificationFieldsChanged(object sender, System.EventArgs e)
        {
            // Other EventArgs types, or property names that are not sort keys, are ignored.
            if (e is PropertyChangedEventArgs propertyChangedEventArgs)
            {
                // The comparison is case-insensitive, so "Start", "start" and "START" all trigger
                // a refresh.
                if (propertyChangedEventArgs.PropertyName.ToLowerInvariant() == "start" ||
                    propertyChangedEventArgs.PropertyName.ToLowerInvariant() == "id")
                {
                    RaisePropertyChanged(() => Fields);
                }
            }
        }

        public IEnumerable<string> DestinationFieldNames
        {
            get
            {
                return _destinationFieldNames;
            }
            set
            {
                _destinationFieldNames = value;
                RaisePropertyChanged(() => DestinationFieldNames);
            }
        }

        /// <summary>
        /// Exposes the names of the RouteImportExportUtility.DataTypes enum values, in the order
        /// EnumHelper returns them.
        /// </summary>
        public IEnumerable<string> DataTypes
        {
            get
            {
                if (_dataTypes == null)
                {
                    // Only each entry's Value is turned into a string. The descriptions EnumHelper
                    // also returns are discarded.
                    _dataTypes = new List<string>(EnumHelper.GetAllValuesAndDescriptions(typeof(RouteImportExportUtility.DataTypes)).Select(vd => vd.Value.ToString()));
                }

                return _dataTypes;
            }
        }

        /// <summary>
        /// The concrete specification type wins: an ExportSpecification always yields Export and an
        /// ImportSpecification yields Import, whatever SetImportExportType stored. The stored value
        /// is used only for null or other specification types.
        /// </summary>
        public ImportExportType ImportExportType
        {
            get
            {
                if (ImportExportSpecification is ExportSpecification)
                    _importExportType = ImportExportType.Export;

                if (ImportExportSpecification is ImportSpecification)
                    _importExportType =ImportExportType.Import;

                return _importExportType;
            }
        }

        /// <summary>
        /// The target field column is shown only for imports, so with an ExportSpecification it
        /// stays hidden even after SetImportExportType(Import).
        /// </summary>
        public bool ShouldTargetFieldColumnBeVisible
        {
            get { return ImportExportType == ImportExportType.Import; }
        }

        /// <summary>
        /// Re-raises every bound property, because the visibility and ordering flags depend on the
        /// type.
        /// </summary>
        public void SetImportExportType(ImportExportType importExportType)
        {
            _importExportType = importExportType;
            RaiseAllPropertyChanged();
        }

        /// <summary>
        /// Builds the default Save As behaviour. The file dialog is configured from the
        /// specification that is current when the action runs, not when it is created.
        /// </summary>
        private System.Action CreateDefaultSaveAsAction()
        {
            return delegate
            {
                // An open-file dialog is used for saving. With CheckFileExists false, a new file
                // name can be typed in.
                var saveFileDialog = new OpenFileDialog
                {
                    InitialDirectory = GetDefaultSpecificationsFolder(),
                    DefaultExt = GetSpecificationFileExtension(),
                    Filter = GetSpecificationFileFilter(),
                    Title = GetSaveAsFileDialogTitle(),
                    CheckFileExists = false
                };

                // ShowDialog returns a nullable bool, so comparing with true treats both cancel
                // (false) and null as "do nothing".
                if (saveFileDialog.ShowDialog() == true)
                {
                    SaveSpecification(saveFileDialog.FileName);
                }
            };
        }

        /// <summary>
        /// Builds the default load behaviour, with CheckFileExists true so only existing files can
        /// be chosen.
        /// </summary>
        private System.Action CreateDefaultSelectSpecificationAction()
        {
            return delegate
            {
                var loadFileDialog = new OpenFileDialog
                {
                    InitialDirectory = GetDefaultSpecificationsFolder(),
                    DefaultExt = GetSpecificationFileExtension(),
                    Filter = GetSpecificationFileFilter(),
                    Title = GetSelectSpecificationFileDialogTitle(),
                    CheckFileExists = true
                };

                if (loadFileDialog.ShowDialog() == true)
                {
                    LoadSpecification(loadFileDialog.FileName);
                }
            };
        }

        /// <summary>
        /// This and the following formatting properties share one pattern: the getter returns a
        /// fixed default when there is no specification, and the setter throws ArgumentException in
        /// that case before it writes through and raises its own change.
        /// </summary>
        public DateOrders SelectedDateOrder
        {
            get
            {
                if (ImportExportSpecification == null)
                    return DateOrders.YearMonthDay;
                return ImportExportSpecification.DateOrder;
            }
            // Only this property's change is raised. Dependent values are not refreshed here.
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.DateOrder = value;
                RaisePropertyChanged(() => SelectedDateOrder);
            }
        }

        public FieldDelimiters SelectedFieldDelimiter
        {
            get
            {
                if (ImportExportSpecification == null)
                    return FieldDelimiters.Comma;
                return ImportExportSpecification.FieldDelimiter;
            }
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.FieldDelimiter = value;
                RaisePropertyChanged(() => SelectedFieldDelimiter);
            }
        }

        public TextQualifiers SelectedTextQualifier
        {
            get
            {
                if (ImportExportSpecification == null)
                    return TextQualifiers.DoubleQuote;
                return ImportExportSpecification.TextQualifier;
            }
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.TextQualifier = value;
                RaisePropertyChanged(() => SelectedTextQualifier);
            }
        }

        public string DateDelimiter
        {
            get
            {
                if (ImportExportSpecification == null)
                    return string.Empty;
                return ImportExportSpecification.DateDelimiter;
            }
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.DateDelimiter = value;
                RaisePropertyChanged(() => DateDelimiter);
            }
        }

        public string TimeDelimiter
        {
            get
            {
                if (ImportExportSpecification == null)
                    return string.Empty;
                return ImportExportSpecification.TimeDelimiter;
            }
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.TimeDelimiter = value;
                RaisePropertyChanged(() => TimeDelimiter);
            }
        }

        public bool UseFourDigitYears
        {
            get
            {
                if (ImportExportSpecification == null)
                    return true;
                return ImportExportSpecification.FourDigitYears;
            }
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.FourDigitYears = value;
                RaisePropertyChanged(() => UseFourDigitYears);
            }
        }

        public bool UseLeadingZerosInDates
        {
            get
            {
                if (ImportExportSpecification == null)
                    return true;
                return ImportExportSpecification.LeadingZerosInDates;
            }
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.LeadingZerosInDates = value;
                RaisePropertyChanged(() => UseLeadingZerosInDates);
            }
        }

        public string DecimalSymbol
        {
            get
            {
                if (ImportExportSpecification == null)
                    return string.Empty;
                return ImportExportSpecification.DecimalSymbol;
            }
            set
            {
                if (ImportExportSpecification == null)
                    throw new System.ArgumentException("Import- or Export-specification is missing");

                ImportExportSpecification.DecimalSymbol = value;
                RaisePropertyChanged(() => DecimalSymbol);
            }
        }

        /// <summary>
        /// Each read returns a new collection sorted by Start and then Id. It holds the same field
        /// objects as the specification, so edits to items reach the specification, but adding to
        /// or removing from the returned collection does not.
        /// </summary>
        public ObservableCollection<IImportExportSpecificationField> Fields
        {
            get
            {
                if (ImportExportSpecification == null)
                    return new ObservableCollection<IImportExportSpecificationField>();

                // For example, fields with (Start, Id) of (0, 3), (0, 1) and (5, 2) come out in
                // the order Id 1, Id 3, Id 2.
                return new ObservableCollection<IImportExportSpecificationField>
                    (ImportExportSpecification.Fields.OrderBy(f => f.Start).ThenBy(f => f.Id));
            }
        }

        /// <summary>
        /// Each command is created once, on first access, and then reused, so
        /// RaiseCanExecuteChanged on it affects the instance the view is bound to.
        /// </summary>
        public RelayCommand OkCommand
        {
            get
            {
                return _okCommand ?? (_okCommand = new RelayCommand(InvokeOkAction, OkAction_CanExecute));
            }
        }

        public RelayCommand CancelCommand
        {
            get
            {
                return _cancelCommand ?? (_cancelCommand = new RelayCommand(InvokeCancelAction, CancelAction_CanExecute));
            }
        }

        public RelayCommand SaveAsCommand
        {
            get
            {
                return _saveAsCommand ?? (_saveAsCommand = new RelayCommand(InvokeSaveAsAction, SaveAsAction_CanExecute));
            }
        }

        public RelayCommand SelectSpecificationCommand
        {
            get
            {
                return _selectSpecificationCommand ?? (_selectSpecificationCommand =
                    new RelayCommand(InvokeSelectSpecificationAction, SelectSpecificationAction_CanExecute));
            }
        }

        public RelayCommand MoveFieldUpCommand
        {
            get
            {
                return _moveFieldUpCommand ?? (_moveFieldUpCommand =
                    new RelayCommand(MoveFieldUp, MoveFieldUp_CanExecute));
            }
        }

        public RelayCommand MoveFieldDownCommand
        {
            get
            {
                return _moveFieldDownCommand ?? (_moveFieldDownCommand =
                    new RelayCommand(MoveFieldDown, MoveFieldDown_CanExecute));
            }
        }

        /// <summary>
        /// Together with IsFixedWidthFileFormat this forms a two-way toggle, where setting one to
        /// false selects the other format. Unlike the formatting setters, a missing specification
        /// makes the setter do nothing instead of throwing.
        /// </summary>
        public bool IsDelimitedFileFormat
        {
            get
            {
                if (ImportExportSpecification == null)
                    return false;

                return ImportExportSpecification.FileFormat == FileFormats.Delimited;
            }
            set
            {
                if (ImportExportSpecification == null)
                    return;

                // Setting false selects FixedWidth, so a value of false from a radio-style binding
                // still leaves exactly one format active.
                ImportExportSpecification.FileFormat = value
                    ? FileFormats.Delimited
                    : FileFormats.FixedWidth;

                // Both format flags and CanChangeFieldOrder depend on FileFormat, so all three
                // must be raised or the view would show stale values.
                RaisePropertyChanged(() => IsDelimitedFileFormat);
                RaisePropertyChanged(() => IsFixedWidthFileFormat);
                RaisePropertyChanged(() => CanChangeFieldOrder);
            }
        }

        /// <summary>
        /// Mirror of IsDelimitedFileFormat: setting true selects FixedWidth, and setting false
        /// selects Delimited.
        /// </summary>
        public bool IsFixedWidthFileFormat
        {
            get
            {
                if (ImportExportSpecification == null)
                    return false;

                return ImportExportSpecification.FileFormat == FileFormats.FixedWidth;
            }
            set
            {
                if (ImportExportSpecification == null)
                    return;

                ImportExportSpecification.FileFormat = value
                    ? FileFormats.FixedWidth
                    : FileFormats.Delimited;

                RaisePropertyChanged(() => IsFixedWidthFileFormat);
                RaisePropertyChanged(() => IsDelimitedFileFormat);
                RaisePropertyChanged(() => CanChangeFieldOrder);
            }
        }

        /// <summary>
        /// Called by OkCommand. When unset, the command does nothing.
        /// </summary>
        public System.Action OkAction { get; set; }

        public System.Action CancelAction { get; set; }

        /// <summary>
        /// Virtual and settable. The constructor fills it with the file dialog default.
        /// </summary>
        public virtual System.Action SaveAsAction { get; set; }

        public virtual System.Action SelectSpecificationAction { get; set; }

        /// <summary>
        /// Reordering is allowed only for delimited export files. With a null specification,
        /// IsDelimitedFileFormat is false, so this is false too.
        /// </summary>
        public bool CanChangeFieldOrder
        {
            get { return ImportExportType == ImportExportType.Export && IsDelimitedFileFormat; }
        }

        public IImportExportSpecificationField SelectedField { get; set; }

        /// <summary>
        /// Moves the selected field one step earlier by swapping Ids with the field that has the
        /// largest smaller Id. For example, with Ids 1, 3 and 5 and Id 5 selected, the field with
        /// Id 3 gets 5 and the selected one gets 3.
        /// </summary>
        private void MoveFieldUp()
        {
            if (MoveFieldUp_CanExecute() == false)
                return;

            var oldId = SelectedField.Id;

            // Fields is re-read and re-sorted here, but it holds the same field objects, so
            // changing their Ids changes the specification.
            var withIdBelow = Fields.Where(f => f.Id < SelectedField.Id).ToList();

            if (withIdBelow.Any() == false)
                return;

            var maxIdBelow = withIdBelow.Max(f => f.Id);
            // Last is taken over the Start-then-Id ordering, which decides the partner when
            // several fields share maxIdBelow.
            var aboveField = Fields.Last(f => f.Id == maxIdBelow);

            // Both Ids are written before Fields is raised, so the view never re-sorts with a
            // half-finished swap.
            SelectedField.Id = maxIdBelow;
            aboveField.Id = oldId;

            // Each Id assignment may also raise FieldsChanged, which re-raises Fields. This
            // explicit raise also covers field types that do not raise it.
            RaisePropertyChanged(() => Fields);

            // Enablement depends on where the selected Id now sits, so both commands are
            // re-queried after the swap.
            MoveFieldDownCommand.RaiseCanExecuteChanged();
            MoveFieldUpCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Up is allowed only when there is a selection whose Id is above the smallest Id present.
        /// An empty field list returns false before Min, which would otherwise throw on an empty
        /// sequence.
        /// </summary>
        private bool MoveFieldUp_CanExecute()
        {
            if (Fields == null || Fields.Any() == false)
                return false;

            if (SelectedField == null)
                return false;

            // The comparison is against the smallest Id value, not the selected field's position
            // in the sorted list.
            var minId = Fields.Min(f => f.Id);

            return SelectedField.Id > minId;
        }

        /// <summary>
        /// Mirror of MoveFieldUp: swaps Ids with the field that has the smallest larger Id. For
        /// example, with Ids 1, 3 and 5 and Id 1 selected, the selected field becomes 3 and the
        /// other becomes 1.
        /// </summary>
        private void MoveFieldDown()
        {
            if (MoveFieldDown_CanExecute() == false)
                return;

            var oldId = SelectedField.Id;

            // Only Ids strictly greater than the selected Id count, so a field that shares its Id
            // is never the partner.
            var withIdAbove = Fields.Where(f => f.Id > SelectedField.Id).ToList();

            if (withIdAbove.Any() == false)
                return;

            var minIdAbove = withIdAbove.Min(f => f.Id);
            // First over the sorted list picks the earliest field when several share minIdAbove.
            var belowField = Fields.First(f => f.Id == minIdAbove);

            SelectedField.Id = minIdAbove;
            belowField.Id = oldId;

            RaisePropertyChanged(() => Fields);

            MoveFieldDownCommand.RaiseCanExecuteChanged();
            MoveFieldUpCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Down is allowed only when a selection exists and its Id is below the largest Id present.
        /// The empty check keeps Max from throwing.
        /// </summary>
        private bool MoveFieldDown_CanExecute()
        {
            if (Fields == null || Fields.Any() == false)
                return false;

            if (SelectedField == null)
                return false;

            var maxId = Fields.Max(f => f.Id);

            return SelectedField.Id < maxId;
        }

        /// <summary>
        /// The Ok and Cancel commands are always enabled and only forward to the optional actions.
        /// </summary>
        private void InvokeOkAction()
        {
            OkAction?.Invoke();
        }

        private bool OkAction_CanExecute()
        {
            return true;
        }

        private void InvokeCancelAction()
        {
            CancelAction?.Invoke();
        }

        private bool CancelAction_CanExecute()
        {
            return true;
        }

        private void InvokeSaveAsAction()
        {
            SaveAsAction?.Invoke();
        }

        /// <summary>
        /// Falls back to the user's Personal folder when the settings, the configured folder or the
        /// folder on disk is missing. Otherwise the configured path is used.
        /// </summary>
        private string GetDefaultSpecificationsFolder()
        {
            // The checks run in order and short-circuit, so a null settings object never reaches
            // DefaultSpecificationsFolder.
            if (ImportExportSpecificationSettings == null ||
                ImportExportSpecificationSettings.DefaultSpecificationsFolder == null ||
                ImportExportSpecificationSettings.DefaultSpecificationsFolder.Exists == false)
            {
                return System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
            }

            return ImportExportSpecificationSettings.DefaultSpecificationsFolder.Path;
        }

        /// <summary>
        /// A specification of any other concrete type, or a null one, is not saved and produces no
        /// error.
        /// </summary>
        private void SaveSpecification(string fileName)
        {
            if (ImportExportSpecification is ExportSpecification)
            {
                SaveExportSpecification(fileName);
            }

            if (ImportExportSpecification is ImportSpecification)
            {
                SaveImportSpecification(fileName);
            }
        }

        /// <summary>
        /// Replaces the wrapped specification with one from the repository. The steps are ordered
        /// so the old object's events stop reaching this view model before the new one is wired up
        /// and announced.
        /// </summary>
        private void LoadSpecification(string fileName)
        {
            // Unsubscribing keeps later field edits on the discarded specification from re-raising
            // Fields here.
            if (ImportExportSpecification != null)
                ImportExportSpecification.FieldsChanged -= ImportExportSpecificationFieldsChanged;
            // The result may be null. Later steps check for that, and the property getters then
            // fall back to their defaults.
            ImportExportSpecification = Repository.LoadSpecification(fileName);
            RegisterImportExportSpecificationEvents(ImportExportSpecification);
            RaiseAllPropertyChanged();

            // SpecificationAdded fires only for a real specification, while SpecificationChanged
            // below fires in every case.
            if (ImportExportSpecification != null)
            {  
                OnSpecificationAdded(new ImportExportSpecificationAddedEventArgs { Specification = ImportExportSpecification });
            }
            
            // This runs after RaiseAllPropertyChanged, so listeners see the view model already
            // showing the new specification.
            OnSpecificationChanged();
        }

        /// <summary>
        /// Used when the whole specification or the import/export type changes, so every property
        /// that reads from them is re-queried, including the derived visibility and ordering flags.
        /// </summary>
        private void RaiseAllPropertyChanged()
        {
            RaisePropertyChanged(() => IsDelimitedFileFormat);
            RaisePropertyChanged(() => IsFixedWidthFileFormat);
            RaisePropertyChanged(() => SelectedFieldDelimiter);
            RaisePropertyChanged(() => SelectedTextQualifier);
            RaisePropertyChanged(() => SelectedDateOrder);
            RaisePropertyChanged(() => DateDelimiter);
            RaisePropertyChanged(() => TimeDelimiter);
            RaisePropertyChanged(() => UseFourDigitYears);
            RaisePropertyChanged(() => UseLeadingZerosInDates);
            RaisePropertyChanged(() => DecimalSymbol);
            RaisePropertyChanged(() => Fields);
            RaisePropertyChanged(() => ShouldTargetFieldColumnBeVisible);
            RaisePropertyChanged(() => CanChangeFieldOrder);
        }

        private void OnSpecificationChanged()
        {
            SpecificationChanged?.Invoke(this, System.EventArgs.Empty);
        }

        private void OnSpecificationAdded(ImportExportSpecificationAddedEventArgs args)
        {
            SpecificationAdded?.Invoke(this, args);
        }

        /// <summary>
        /// The import and export paths do the same thing: they store the chosen path on the
        /// specification and then hand it to the repository.
        /// </summary>
        private void SaveImportSpecification(string fileName)
        {
            ImportExportSpecification.FileName = fileName;
            Repository.AddSpecification(ImportExportSpecification);
        }

        private void SaveExportSpecification(string fileName)
        {
            ImportExportSpecification.FileName = fileName;
            Repository.AddSpecification(ImportExportSpecification);
        }

        /// <summary>
        /// The title is chosen by the concrete specification type, and an unknown or null
        /// specification gives an empty title.
        /// </summary>
        private string GetSaveAsFileDialogTitle()
        {
            return ImportExportSpecification switch
            {
                ExportSpecification _ => Strings.ImportExportSpecificationView_Export_SaveAsFileDialogTitle,
                ImportSpecification _ => Strings.ImportExportSpecificationView_Import_SaveAsFileDialogTitle,
                _ => string.Empty,
            };
        }

        private string GetSelectSpecificationFileDialogTitle()
        {
            return ImportExportSpecification switch
            {
                ExportSpecification _ => Strings.ImportExportSpecificationView_Export_SelectSpecificationFileDialogTitle,
                ImportSpecification _ => Strings.ImportExportSpecificationView_Import_SelectSpecificationFileDialogTitle,
                _ => string.Empty,
            };
        }

        private string GetSpecificationFileFilter()
        {
            return ImportExportSpecification switch
            {
                ExportSpecification _ => ImportExportFileFilters.AllExportSpecifications.Description(),
                ImportSpecification _ => ImportExportFileFilters.AllImportSpecifications.Description(),
                _ => string.Empty,
            };
        }

        /// <summary>
        /// Export reads its extension from an enum description, while import uses a fixed literal.
        /// Other types or null give an empty string.
        /// </summary>
        private string GetSpecificationFileExtension()
        {
            return ImportExportSpecification switch
            {
                ExportSpecification _ => ImportExportFileExtensions.AllExportSpecifications.Description(),
                ImportSpecification _ => ".ris",
                _ => string.Empty,
            };
        }

        /// <summary>
        /// Save As is enabled only while a specification is loaded.
        /// </summary>
        private bool SaveAsAction_CanExecute()
        {
            return ImportExportSpecification != null;
        }

        private void InvokeSelectSpecificationAction()
        {
            SelectSpecificationAction?.Invoke();
        }

        /// <summary>
        /// Selecting is always allowed, even with no current specification, because it replaces
        /// whatever is there.
        /// </summary>
        private bool SelectSpecificationAction_CanExecute()
        {
            return true;
        }
    }
}
