/*
 * Abstract base for the route import and export dialogs. It holds the file name, busy and error
 * state, and the selected specification, which lives in a child ImportExportSpecificationViewModel
 * that is rebuilt whenever the selection changes. Subclasses supply the import or export type, the
 * specification repository, the available specification list and the child's event handlers. The
 * constructor calls several of these abstract methods, so they run before any subclass constructor
 * body. Setting FileName refreshes the subclass commands and then calls its AfterFileNameChanged
 * hook.
 */
using SelnoTix.UIInfrastructure.ViewModels;
using ASInterfaces.UserInterfaces;
using Microsoft.Win32;
using RouteImportExportUtility;
using System.Collections.ObjectModel;
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.RouteEditor.ViewModel
{
    using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

    using SelnoTix.Utility.ASIoUtility;

    /// <summary>
    /// The import export routes view model.
    /// </summary>
    public abstract class ImportExportRoutesViewModelBase : ASViewModelBase
    {
        private ImportExportSpecificationViewModel _importExportSpecificationViewModel;
        private ObservableCollection<ImportExportSpecificationBase> _availableSpecifications;
        private bool _isBusy;
        private string _errorMessage;
        private string _fileName;
        private GalaSoft.MvvmLight.Command.RelayCommand _cancelCommand;
        private GalaSoft.MvvmLight.Command.RelayCommand _browseForFileCommand;

        /// <summary>
        /// The owning editor view model. It supplies the user and its account to the repository and
        /// to the specifications folder.
        /// </summary>
        protected RouteEditorViewModel Parent { get; }

        protected ImportExportSpecificationSettings ImportExportSpecificationSettings { get; }

        protected IImportExportSpecificationRepository ImportExportSpecificationRepository { get; }

        public ImportExportRoutesViewModelBase(RouteEditorViewModel parent)
        {
            // Parent has to be set first, because the settings initializer below reads Parent.User
            // for the specifications folder.
            this.Parent = parent;

            this.ImportExportSpecificationSettings = new ImportExportSpecificationSettings
                                                         {
                                                             ShouldOkButtonBeVisible = false,
                                                             ShouldCancelButtonBeVisible = false,
                                                             ShouldBrowseSpecificationsButtonBeVisible = true,
                                                             ShouldSaveAsButtonBeVisible = true,
                                                             DefaultSpecificationsFolder = this.GetDefaultSpecificationsFolder(),
                                                         };

            // The repository is created before the child view model. CreateViewModel passes it to
            // the child.
            this.ImportExportSpecificationRepository = this.GetImportExportSpecificationRepository(this.Parent.User);

            // Starts with a child that has no specification, so SelectedSpecification reads null
            // until one is chosen.
            this.ImportExportSpecificationViewModel = this.CreateViewModel(null);

            // Runs last. The subclass override can set SelectedSpecification, which needs the
            // repository and the settings already in place.
            this.AvailableSpecifications = this.GetAvailableImportExportSpecifications();
        }

        public ImportExportSpecificationViewModel ImportExportSpecificationViewModel
        {
            get
            {
                return this._importExportSpecificationViewModel;
            }
            set
            {
                this._importExportSpecificationViewModel = value;
                this.RaisePropertyChanged(nameof(this.ImportExportSpecificationViewModel));
            }
        }

        public ObservableCollection<ImportExportSpecificationBase> AvailableSpecifications
        {
            get
            {
                return this._availableSpecifications;
            }
            set
            {
                this._availableSpecifications = value;
                this.RaisePropertyChanged(nameof(this.AvailableSpecifications));
            }
        }

        /// <summary>
        /// Stores nothing itself. The value lives in the child view model, and setting it replaces
        /// that child.
        /// </summary>
        public ImportExportSpecificationBase SelectedSpecification
        {
            get
            {
                return this.ImportExportSpecificationViewModel.ImportExportSpecification;
            }
            set
            {
                // Two ImportExportSpecificationViewModel notifications are raised: the first with
                // null, the second with the new child built around the value.
                this.ImportExportSpecificationViewModel = null;
                this.ImportExportSpecificationViewModel = this.CreateViewModel(value);
                this.RaisePropertyChanged(nameof(this.SelectedSpecification));

                // IsSpecificationSelected has no setter, so its change is raised here explicitly.
                this.RaisePropertyChanged(() => this.IsSpecificationSelected);
            }
        }

        public bool IsSpecificationSelected => this.SelectedSpecification != null;

        public bool IsBusy
        {
            get
            {
                return this._isBusy;
            }
            set
            {
                this._isBusy = value;
                this.RaisePropertyChanged(nameof(this.IsBusy));
            }
        }

        public string ErrorMessage
        {
            get
            {
                return this._errorMessage;
            }
            set
            {
                this._errorMessage = value;
                this.RaisePropertyChanged(nameof(this.ErrorMessage));
            }
        }

        /// <summary>
        /// Setter order: store the value, notify, let the subclass refresh its commands, then run
        /// the subclass hook. The hook may assign FileName again, which re-enters this setter.
        /// </summary>
        public string FileName
        {
            get
            {
                return this._fileName;
            }
            set
            {
                this._fileName = value;
                this.RaisePropertyChanged(nameof(this.FileName));

                this.RaiseAllCommandsCanExecuteChanged();

                this.AfterFileNameChanged();
            }
        }

        protected abstract void AfterFileNameChanged();

        public GalaSoft.MvvmLight.Command.RelayCommand CancelCommand
        {
            get
            {
                return this._cancelCommand ?? (this._cancelCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.Cancel, () => this.Cancel_CanExecute()));
            }
        }

        public GalaSoft.MvvmLight.Command.RelayCommand BrowseForFileCommand
        {
            get
            {
                return this._browseForFileCommand ?? (this._browseForFileCommand = new GalaSoft.MvvmLight.Command.RelayCommand(this.BrowseForFile, () => this.BrowseForFile_CanExecute()));
            }
        }

        protected abstract void RaiseAllCommandsCanExecuteChanged();

        protected abstract ImportExportType GetImportExportType();

        protected abstract IImportExportSpecificationRepository GetImportExportSpecificationRepository(IUser parentUser);

        private void Cancel()
        {
            this.OnFinished();
        }

        private bool Cancel_CanExecute()
        {
            return true;
        }

        /// <summary>
        /// CheckFileExists is false, so the user can type the name of a file that does not exist
        /// yet. The chosen name goes through the FileName setter and its hook.
        /// </summary>
        private void BrowseForFile()
        {
            var selectFile = new OpenFileDialog
                                 {
                                     
                                     InitialDirectory = this.GetInitialImportExportFileDirectory(),
                                     Title = Strings.ExportRoutesView_SelectRouteExportFileNameTitle,

                                     CheckFileExists = false,
                                 };

            var result = selectFile.ShowDialog();
            // ShowDialog returns a bool?. Both null and false leave FileName unchanged.
            if (result == null || !result.Value)
            {
                // cancelled
                return;
            }

            this.FileName = selectFile.FileName;
        }

        private bool BrowseForFile_CanExecute()
        {
            return true;
        }

        /// <summary>
        /// The child's events are wired to the subclass handlers, and the child is told whether it
        /// serves an import or an export. This needs the repository and settings to be set already.
        /// </summary>
        protected ImportExportSpecificationViewModel CreateViewModel(ImportExportSpecificationBase importExportSpecification)
        {
            var importExportSpecificationViewModel = new ImportExportSpecificationViewModel(
                importExportSpecification,
                this.ImportExportSpecificationRepository,
                this.ImportExportSpecificationSettings);
            importExportSpecificationViewModel.SpecificationChanged += this.ImportExportSpecificationViewModel_SpecificationChanged;
            importExportSpecificationViewModel.SpecificationAdded += this.ImportExportSpecificationViewModel_SpecificationAdded;
            importExportSpecificationViewModel.SpecificationSaved += this.ImportExportSpecificationViewModel_SpecificationSaved;

            importExportSpecificationViewModel.SetImportExportType(this.GetImportExportType());

            return importExportSpecificationViewModel;
        }

        private ASDirectory GetDefaultSpecificationsFolder()
        {
            // Reads the shared data folder for route data for the parent user's current account.
            return ASConfiguration.EApplication.GenericInstance
                .ApplicationSettings.GetSharedDataDir(PPSDataType.ROUTE, this.Parent.User.CurrentAccount);
        }

        protected abstract void ImportExportSpecificationViewModel_SpecificationChanged(object sender, EventArgs e);

        protected abstract void ImportExportSpecificationViewModel_SpecificationAdded(object sender, ImportExportSpecificationAddedEventArgs e);

        protected abstract void ImportExportSpecificationViewModel_SpecificationSaved(object sender, EventArgs e);

        protected abstract void OnFinished();

        protected abstract string GetInitialImportExportFileDirectory();

        protected abstract ObservableCollection<ImportExportSpecificationBase> GetAvailableImportExportSpecifications();

        /// <summary>
        /// A null or empty message from ImportExportFieldHelper.ValidateFields means the
        /// specification is valid. Otherwise the message is stored in ErrorMessage, so callers only
        /// have to stop. The specification must not be null.
        /// </summary>
        protected bool ValidateSpecification(ImportExportSpecificationBase specification)
        {
            var validationErrorMessage = ImportExportFieldHelper.ValidateFields(specification.Fields, this.GetImportExportType(), specification.FileFormat);

            if (string.IsNullOrEmpty(validationErrorMessage))
            {
                return true;
            }

            this.ErrorMessage = validationErrorMessage;

            return false;
        }
    }
}
