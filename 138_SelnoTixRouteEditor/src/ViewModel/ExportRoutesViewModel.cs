/*
 * Dialog view model that exports the routes marked for action in the parent editor to a file,
 * using a selected export specification. ExportCommand starts the export, which first validates
 * the specification. The routes are then converted to legacy routes and written by
 * RouteExportHandler on a thread-pool task. On success, the export file name is stored in a
 * last-used settings file and a message box is shown. IsBusy is set for the whole run, and
 * failures end up in ErrorMessage. Whenever FileName is set, a missing folder or extension is
 * filled in and the user is told about the change.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using SelnoTix.RouteEditor.ViewModel.Converters;
using SelnoTix.RouteEditor.ViewModel.Helpers;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.UIInfrastructure.ViewModels;
using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight.Command;
using RouteImportExportUtility;

namespace SelnoTix.RouteEditor.ViewModel
{
    using SelnoTix.RouteEditor.ViewModel.Converters;
    using SelnoTix.RouteEditor.ViewModel.Helpers;
    using SelnoTix.Utility.ASIoUtility;

    using RouteImportExportUtility;

    public class ExportRoutesViewModel : ImportExportRoutesViewModelBase
    {
        public event EventHandler Finished;

        /// <summary>
        /// Created on first access to ExportCommand and reused afterwards.
        /// </summary>
        private RelayCommand _exportCommand;

        public string BusyContent => "Exporting routes";

        public RelayCommand ExportCommand
        {
            get
            {
                // CanExportRoutes is only re-queried when RaiseAllCommandsCanExecuteChanged raises
                // CanExecuteChanged.
                return this._exportCommand ?? (this._exportCommand = new RelayCommand(this.ExportRoutes, () => this.CanExportRoutes()));
            }
        }

        public ExportRoutesViewModel(RouteEditorViewModel parent)
            : base(parent)
        {
        }

        protected override ImportExportType GetImportExportType()
        {
            return ImportExportType.Export;
        }

        protected override IImportExportSpecificationRepository GetImportExportSpecificationRepository(IUser user)
        {
            return new ExportSpecificationRepository(user);
        }

        /// <summary>
        /// SelectedSpecification is read from the child specification view model. Its bindings are
        /// therefore refreshed here when that child reports a change.
        /// </summary>
        protected override void ImportExportSpecificationViewModel_SpecificationChanged(object sender, EventArgs e)
        {
            this.RaisePropertyChanged(() => this.SelectedSpecification);

            this.RaisePropertyChanged(() => this.IsSpecificationSelected);
        }

        /// <summary>
        /// Appends only the new specification rather than reloading the list.
        /// </summary>
        protected override void ImportExportSpecificationViewModel_SpecificationAdded(object sender, ImportExportSpecificationAddedEventArgs e)
        {
            this.AvailableSpecifications.Add(e.Specification);
        }

        /// <summary>
        /// Rebuilds the whole list from the repository. If exactly one export specification exists,
        /// GetAvailableImportExportSpecifications selects it again.
        /// </summary>
        protected override void ImportExportSpecificationViewModel_SpecificationSaved(object sender, EventArgs e)
        {
            this.AvailableSpecifications = this.GetAvailableImportExportSpecifications();
        }

        /// <summary>
        /// The base FileName setter calls this, so the export button is re-enabled or disabled as
        /// soon as the file name changes.
        /// </summary>
        protected override void RaiseAllCommandsCanExecuteChanged()
        {
            this.ExportCommand.RaiseCanExecuteChanged();
        }

        private void ExportRoutes()
        {
            // Export is started without waiting for it to finish. Its own try, catch and finally
            // handle errors and reset IsBusy.
            this.Export();
        }

        private async Task Export()
        {
            try
            {
                this.IsBusy = true;

                // Clears any error from a previous attempt before this one starts.
                this.ErrorMessage = string.Empty;

                // The can-execute check requires a selected specification, which
                // ValidateSpecification dereferences. On failure, ValidateSpecification has
                // already put the message into ErrorMessage.
                var validationResult = this.ValidateSpecification(this.SelectedSpecification);
                if (!validationResult)
                {
                    // Error already handled
                    return;
                }

                // ExportRoutesAsync catches its own exceptions and reports them in the result. The
                // catch below therefore sees only failures from validation, saving the file name
                // or the message box.
                var result = await this.ExportRoutesAsync();
                if (!result.IsSuccess)
                {
                    this.ErrorMessage = result.ErrorMessage;
                    return;
                }

                // The file name is stored only after a successful export, so a failed export never
                // changes the initial browse folder.
                this.SaveLastUsedExportFileName();

                System.Windows.Forms.MessageBox.Show(
                    Strings.ExportRoutesView_RouteExportSucceeded,
                    Strings.ExportRoutesView_RouteExportSucceededTitle,
                    System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                this.ErrorMessage = Strings.ExportRoutesView_ErrorExportingRoutesMessage + ": " + ex.Message;
                ASLogManager.Instance.GetLogger(typeof(ExportRoutesViewModel)).Debug($"Error exporting routes to file: {ex}");
            }
            finally
            {
                this.IsBusy = false;
            }
        }

        private async Task<ExportRoutesResult> ExportRoutesAsync()
        {
            // Conversion and file writing run on a thread-pool thread. The awaiting Export method
            // resumes afterwards to update IsBusy and ErrorMessage.
            return await Task.Run(
                       () =>
                           {
                               try
                               {
                                   var legacyRoutes = new RouteListViewItemToLegacyRouteConverter();
                                   var legacyRoutesList = legacyRoutes.ConvertRoutes(this.Parent.RoutesMarkedForAction);
                                   var routeExportHandler = new RouteExportHandler();
                                   // The as cast gives null for a selected specification that is
                                   // not an ExportSpecification. The available list itself holds
                                   // only ExportSpecification items.
                                   routeExportHandler.Export(this.FileName, this.SelectedSpecification as ExportSpecification, legacyRoutesList);
                                   return new ExportRoutesResult { IsSuccess = true };
                               }
                               catch (Exception ex)
                               {
                                   ASLogManager.Instance.GetLogger(typeof(ExportRoutesViewModel)).Debug($"Error exporting routes.{Environment.NewLine}{ex}");
                                   // The user sees only the exception message, while the full
                                   // exception goes to the log.
                                   return new ExportRoutesResult
                                              {
                                                  IsSuccess = false,
                                                  ErrorMessage = "Error exporting routes." + Environment.NewLine
                                                                  + ex.Message
                                              };
                               }
                           });
        }

        private void SaveLastUsedExportFileName()
        {
            // If the settings file is not there, the name is only logged and not written. The
            // export itself has already succeeded.
            var fileName = LastUsedSettingsHelper.GetLastUsedExportFileName(true);
            if (!File.Exists(fileName))
            {
                ASLogManager.Instance.GetLogger(typeof(ExportRoutesViewModel)).Debug("Error saving last used export filename. Could not create file: " + fileName);
                return;
            }

            try
            {
                // The whole file content is replaced with the path just exported to.
                // GetInitialImportExportFileDirectory reads it back.
                File.WriteAllText(fileName, this.FileName);
            }
            catch (Exception ex)
            {
                var message = $"Error saving last used export filename. Could not write to file: {fileName}{Environment.NewLine}{ex}";
                ASLogManager.Instance.GetLogger(typeof(ExportRoutesViewModel)).Debug(message);
            }
        }

        private bool CanExportRoutes()
        {
            // All four conditions are needed: a specification, a non-null and non-empty set of
            // marked routes, and a file name.
            return this.SelectedSpecification != null
                   && this.Parent.RoutesMarkedForAction != null
                   && this.Parent.RoutesMarkedForAction.Any()
                   && !string.IsNullOrEmpty(this.FileName);
        }

        /// <summary>
        /// Raised when the base Cancel command runs. Listeners use it to close the dialog.
        /// </summary>
        protected override void OnFinished()
        {
            this.Finished?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Falls back to the user's Personal folder when the settings file is missing, when it is
        /// empty, or when its content cannot be parsed as a path. For example, a stored
        /// "C:\data\routes.csv" gives "C:\data".
        /// </summary>
        protected override string GetInitialImportExportFileDirectory()
        {
            var lastUsedExportFileName = LastUsedSettingsHelper.GetLastUsedExportFileName(true);
            if (!File.Exists(lastUsedExportFileName))
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }

            var lastUsedFileName = File.ReadAllText(lastUsedExportFileName);
            if (string.IsNullOrEmpty(lastUsedFileName))
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }
            try
            {
                var fileInfo = new FileInfo(lastUsedFileName);
                return fileInfo.DirectoryName;
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(ExportRoutesViewModel)).Debug($"An error occurred getting Initial Export File directory. {ex}");
                return Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }
        }

        protected override System.Collections.ObjectModel.ObservableCollection<ImportExportSpecificationBase> GetAvailableImportExportSpecifications()
        {
            // Only ExportSpecification items from the repository are kept. Any other specification
            // types it returns are left out.
            var availableImportExportSpecifications = this.ImportExportSpecificationRepository.GetAllSpecifications().OfType<ExportSpecification>();

            // When exactly one specification exists, it is selected automatically. Its setter
            // builds a new child specification view model.
            if (availableImportExportSpecifications.Count() == 1)
            {
                this.SelectedSpecification = availableImportExportSpecifications.First();
            }

            return new System.Collections.ObjectModel.ObservableCollection<ImportExportSpecificationBase>(availableImportExportSpecifications);
        }

        /// <summary>
        /// Fills in a missing folder and then a missing extension. For example, "routes" becomes
        /// "&lt;Personal&gt;\routes" and then "&lt;Personal&gt;\routes.csv", and the message names
        /// both changes.
        /// </summary>
        protected override void AfterFileNameChanged()
        {
            var message = string.Empty;

            var fileName = this.FileName;
            // Path.GetDirectoryName returns an empty string for a bare name such as "routes", so
            // only such names get the Personal folder.
            if (!this.HasPathBeenSpecified(fileName))
            {
                message = Strings.ExportRoutesView_NoPathSpecifiedForFileName;

                fileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), this.FileName);
            }

            if (!this.HasExtensionBeenSpecified(fileName))
            {
                if (!string.IsNullOrEmpty(message))
                {
                    message = message + Environment.NewLine;
                }

                message = message + Strings.ExportRoutesView_NoExtensionSpecifiedForFileName;

                // The extension check runs on the name with the folder already added, so both
                // fixes can apply in one pass.
                fileName = fileName + ".csv";
            }

            // Nothing was added, so FileName is left unchanged and no message is shown.
            if (string.IsNullOrEmpty(message))
            {
                return;
            }

            // Assigning FileName re-enters the setter, which calls this method again. The new name
            // already has a folder and an extension, so that second call returns at the
            // empty-message check.
            this.FileName = fileName;

            message = message + Environment.NewLine + Strings.ExportRoutesView_FileNameChangedToMessage + ": " + fileName;

            System.Windows.Forms.MessageBox.Show(message, Strings.ExportRoutesView_FileNameChangedTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// Path.GetExtension returns an empty string for a name without an extension, such as
        /// "routes".
        /// </summary>
        private bool HasExtensionBeenSpecified(string fileName)
        {
            return !string.IsNullOrEmpty(Path.GetExtension(fileName));
        }

        private bool HasPathBeenSpecified(string fileName)
        {
            return !string.IsNullOrEmpty(Path.GetDirectoryName(fileName));
        }
    }
}
