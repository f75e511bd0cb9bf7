/*
 * Drives importing routes from a file. Choosing an existing file builds a default import
 * specification from it and selects it. The Import command then validates the specification, reads
 * and converts the file on a worker thread, and asks whether to replace or append. The chosen
 * action and the routes go to ImportCompleted subscribers, and the file name is stored so the next
 * import starts in its folder. The overrides give the base class the import type, repository,
 * specification list and initial directory.
 */
using System;
using System.Collections.Generic;
using System.IO;
using ASInterfaces.UserInterfaces;
using System.Linq;
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using SelnoTix.RouteEditor.ViewModel.Converters;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASStringUtility;
using RouteImportExportUtility;
using Telerik.Windows.Controls;
using GalaSoft.MvvmLight.Command;
using SelnoTix.RouteEditor.ViewModel.Helpers;

namespace SelnoTix.RouteEditor.ViewModel
{
    /// <summary>
    /// Carries the background import's outcome back to Import, so a failure arrives as IsSuccess
    /// false with a message instead of an exception.
    /// </summary>
    internal class ImportRoutesResult
    {
        public bool IsSuccess { get; set; }
        public string ErrorMessage { get; set; }

        public IEnumerable<RouteListViewItem> ImportedRoutes { get; set; }
    }

    public class ImportRoutesViewModel : ImportExportRoutesViewModelBase
    {
        public event EventHandler Finished;
        public event ImportCompletedEventHandler ImportCompleted;

        public ImportRoutesViewModel(RouteEditorViewModel parent) : base(parent)
        {
        }

        protected override ImportExportType GetImportExportType()
        {
            return ImportExportType.Import;
        }

        protected override IImportExportSpecificationRepository GetImportExportSpecificationRepository(IUser user)
        {
            return new ImportSpecificationRepository(user);
        }

        protected override void ImportExportSpecificationViewModel_SpecificationChanged(object sender, EventArgs e)
        {
            RaisePropertyChanged(() => SelectedSpecification);
            RaisePropertyChanged(() => IsSpecificationSelected);
        }

        /// <summary>
        /// An added specification is appended to the current list, while a saved one causes the
        /// whole list to be rebuilt from the repository.
        /// </summary>
        protected override void ImportExportSpecificationViewModel_SpecificationAdded(object sender, ImportExportSpecificationAddedEventArgs e)
        {
            AvailableSpecifications.Add(e.Specification);
        }

        protected override void ImportExportSpecificationViewModel_SpecificationSaved(object sender, EventArgs e)
        {
            AvailableSpecifications = GetAvailableImportExportSpecifications();
        }

        public string BusyContent
        {
            get
            {
                return "Importing routes";
            }
        }


        private RelayCommand _importCommand;

        public RelayCommand ImportCommand
        {
            get
            {
                // The command is created on first read and reused afterwards.
                return _importCommand ?? (_importCommand = new RelayCommand(ImportRoutes, Import_CanExecute));
            }
        }

        protected override void RaiseAllCommandsCanExecuteChanged()
        {
            ImportCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Starts Import without awaiting it, because RelayCommand takes a void action; Import
        /// catches exceptions inside its own body.
        /// </summary>
        private void ImportRoutes()
        {
            Import();
        }

        private async Task Import()
        {
            try
            {
                // IsBusy is set first and cleared in finally, so every early return below also
                // ends the busy state.
                IsBusy = true;
                ErrorMessage = string.Empty;

                if (!ValidateSpecification(SelectedSpecification))
                {
                    return;
                }

                var importResult = await ImportRoutesAsync();

                if (!importResult.IsSuccess)
                {
                    ErrorMessage = importResult.ErrorMessage;
                    return;
                }

                // Yes replaces the existing routes, No appends, and Cancel returns before
                // ImportCompleted is raised or the file name is stored.
                var importedRoutes = importResult.ImportedRoutes;
                var result = System.Windows.Forms.MessageBox.Show(
                    "The imported routes will replace the existing routes." + Environment.NewLine +
                    "Are you sure you want to do this?" + Environment.NewLine +
                    "(Click 'No' to append the imported routes to the database)",
                    "Import routes",
                    System.Windows.Forms.MessageBoxButtons.YesNoCancel,
                    System.Windows.Forms.MessageBoxIcon.Exclamation);

                if (result == System.Windows.Forms.DialogResult.Cancel)
                {
                    return;
                }
                if (result == System.Windows.Forms.DialogResult.No)
                {
                    OnImportCompleted(new ImportCompletedEventHandlerArgs(ImportRoutesAction.Append, importedRoutes));
                }
                else
                {
                    OnImportCompleted(new ImportCompletedEventHandlerArgs(ImportRoutesAction.Overwrite, importedRoutes));
                }

                // Reached only after Yes or No, so a cancelled or failed import leaves the stored
                // file name unchanged.
                SaveLastUsedImportFileName();
            }
            catch (Exception ex)
            {
                ErrorMessage = "Error importing routes from file: " + ex.Message;
                ASLogManager.Instance.GetLogger(typeof(ImportRoutesViewModel)).Debug(string.Format("Error importing routes from file: {0}", ex));
            }
            finally
            {
                IsBusy = false;
            }
        }

        /// <summary>
        /// Reads and converts on a thread-pool thread. The as cast gives null when the selected
        /// specification is not an ImportSpecification. Exceptions are logged and returned in the
        /// result rather than rethrown.
        /// </summary>
        private async Task<ImportRoutesResult> ImportRoutesAsync()
        {
            return await Task.Run(() =>
            {
                try
                {
                    var handler = new RouteImportHandler();
                    var importedRoutes = handler.Import(FileName, SelectedSpecification  as ImportSpecification);

                    var converter = new LegacyRouteListToRouteListViewItemConverter();
                    var routes = converter.ConvertRoutes(importedRoutes);
                    return new ImportRoutesResult { IsSuccess = true, ImportedRoutes = routes };
                }
                catch (Exception ex)
                {
                    ASLogManager.Instance.GetLogger(typeof(ImportRoutesViewModel)).Debug(string.Format("Error importing routes.{0}{1}", Environment.NewLine, ex));
                    return new ImportRoutesResult { IsSuccess = false, ErrorMessage = "Error importing routes." + Environment.NewLine + ex.Message };
                }
            });
        }

        /// <summary>
        /// Copying the event to a local keeps the null check and the call on the same delegate.
        /// </summary>
        private void OnImportCompleted(ImportCompletedEventHandlerArgs args)
        {
            var importCompleted = ImportCompleted;
            if (importCompleted == null)
            {
                return;
            }
            importCompleted(this, args);
        }


        /// <summary>
        /// Writes only into an existing settings file; if none is in place after the helper call,
        /// this is logged and nothing is written.
        /// </summary>
        private void SaveLastUsedImportFileName()
        {
            var fileName = LastUsedSettingsHelper.GetLastUsedImportFileName(true);
            if (!File.Exists(fileName))
            {
                ASLogManager.Instance.GetLogger(typeof(ImportRoutesViewModel)).Debug("Error saving last used import filename. Could not create file: " + fileName);
                return;
            }
            try
            {
                File.WriteAllText(fileName, FileName);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(ImportRoutesViewModel)).Debug(string.Format("Error saving last used import filename. Could not write to file: {0}{1}{2}", 
                    fileName, Environment.NewLine, ex));
            }
        }


        /// <summary>
        /// File existence is checked each time the command is queried, so a file removed after
        /// selection disables Import at the next requery.
        /// </summary>
        private bool Import_CanExecute()
        {
            return SelectedSpecification != null && !string.IsNullOrEmpty(FileName) && File.Exists(FileName);
        }


        protected override void OnFinished()
        {
            var finished = Finished;
            if (finished == null)
            {
                return;
            }
            finished(this, EventArgs.Empty);
        }

        /// <summary>
        /// Falls back to the Personal folder when the settings file is missing or empty, or when
        /// its content cannot form a FileInfo; otherwise returns the directory of the stored full
        /// path.
        /// </summary>
        protected override string GetInitialImportExportFileDirectory()
        {
            var fileName = LastUsedSettingsHelper.GetLastUsedImportFileName(true);
            if (!File.Exists(fileName))
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }
            var content = File.ReadAllText(fileName);
            if (string.IsNullOrEmpty(content))
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }

            try
            {
                var fileInfo = new FileInfo(content);
                return fileInfo.DirectoryName;
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(ExportRoutesViewModel)).Debug(string.Format("An error occurred getting Initial Import File directory. {0}", ex));
                return Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }
        }

        /// <summary>
        /// Only ImportSpecification entries from the repository are offered.
        /// </summary>
        protected override ObservableCollection<ImportExportSpecificationBase> GetAvailableImportExportSpecifications()
        {
            return new ObservableCollection<ImportExportSpecificationBase>(ImportExportSpecificationRepository.GetAllSpecifications().OfType<ImportSpecification>());
        }

        /// <summary>
        /// Each change to an existing file adds another specification generated from that file's
        /// contents and selects it; the new specification's own file name points into the temp
        /// folder.
        /// </summary>
        protected override void AfterFileNameChanged()
        {
            if (string.IsNullOrEmpty(FileName))
            {
                return;
            }

            if (!File.Exists(FileName))
            {
                return;
            }

            var newSpec = new ImportSpecification();
            newSpec.InitializeSpecificationFromDataFile(FileName);
            newSpec.FileName = Path.Combine(Path.GetTempPath(), "DefaultImportSpecification.ris");
            AvailableSpecifications.Add(newSpec);
            SelectedSpecification = newSpec;
        }
    }
}
