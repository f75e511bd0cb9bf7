/*
 * Backs the corporate data settings screen. It edits the shared data path and the banner timeout,
 * both held on the application settings, and saves them on demand. It also owns seven child view
 * models, one per account section. Picking an account through SelectedAccount resets that
 * account's configuration and hands the account to every child, unless the account name marks a
 * missing shared folder, in which case a warning is shown instead. A PropertyChanged handler turns
 * any edit of this object's own properties into a dirty flag that enables SaveCommand, and a
 * successful save clears the flag. Edits made inside the child view models are raised on those
 * objects and do not set this flag.
 */
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using CErrorController;
using ConfigurationUtilities;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using PPS8SettingsManager.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Security;
using System.Windows.Forms;

namespace PPS8SettingsManager.ViewModels
{
    public class CorporateDataViewModel : ViewModelBase
    {
        /// <summary>
        /// Dirty flag read by SaveCommand's CanExecute. The PropertyChanged handler sets it, and
        /// only a successful SaveSettingsToRegistry clears it.
        /// </summary>
        private bool m_HasAnythingChanged;

        private RaimPredictionViewModel m_RaimViewModel;
        private FlightAgendaViewModel m_FlightAgendaViewModel;
        private RiskAssessmentViewModel m_RiskAssessmentViewModel;
        private DocumentLayoutViewModel m_DocumentLayoutViewModel;
        private FeaturesViewModel m_FeaturesViewModel;
        private CurrencyViewModel m_CurrencyViewModel;
        private FuelPriceViewModel m_FuelPriceViewModel;
        private IAccount m_SelectedAccount;
        /// <summary>
        /// Id of the warning sent when a missing-shared-folder account was picked, kept so the next
        /// selection change can remove it; Guid.Empty when no such warning has been recorded.
        /// </summary>
        private Guid m_LastWarningMessageSelectedAccountGuid = Guid.Empty;
        private readonly ASLog s_log = ASLogManager.Instance.GetLogger(typeof(CorporateDataViewModel));

        public CorporateDataViewModel()
        {
            // Save is enabled only while m_HasAnythingChanged is true; the predicate is
            // re-evaluated each time RaiseCanExecuteChanged is called.
            SaveCommand = new RelayCommand(SaveSettingsToRegistry, () => m_HasAnythingChanged);
            BrowseSharedDataPathCommand = new RelayCommand(BrowseSharedDataPath);

            PropertyChanged += (o, e) =>
            {
                // Selection notifications are excluded so that choosing an account does not count
                // as an unsaved edit; every other property raised on this object, such as
                // SharedDataPath or InfoWarningBannerAutoTimeout, marks the screen dirty.
                if(e.PropertyName != "SelectedAccount" && e.PropertyName != "AccountIsSelected")
                {
                    m_HasAnythingChanged = true;
                    SaveCommand.RaiseCanExecuteChanged();
                }
            };

            // The children are created once and reused for every account; SelectedAccount changes
            // their Account instead of replacing them.
            m_RaimViewModel = new RaimPredictionViewModel();
            m_FlightAgendaViewModel = new FlightAgendaViewModel();
            m_RiskAssessmentViewModel = new RiskAssessmentViewModel();
            m_DocumentLayoutViewModel = new DocumentLayoutViewModel();
            m_FeaturesViewModel = new FeaturesViewModel();
            m_CurrencyViewModel = new CurrencyViewModel();
            m_FuelPriceViewModel = new FuelPriceViewModel();
        }

        /// <summary>
        /// Validates the shared data path, then persists the install-root settings, which already
        /// hold the values written by the property setters. On any failure the dirty flag stays
        /// set, so SaveCommand remains enabled for another attempt.
        /// </summary>
        public void SaveSettingsToRegistry()
        {
            try
            {
                // check shared data path: if path is not correct data are not saved
                ASDirectory directory = new ASDirectory(SharedDataPath);
                // A malformed path and a well-formed path that does not exist both abort the save
                // before anything is written.
                if (!directory.IsWellFormed || !directory.Exists)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, "Shared data path: " + "Invalid path - data could not be saved", null);
                    s_log.Warning("Invalid path - data could not be saved");
                    return;
                }

                // save data
                EApplication.GenericInstance.ApplicationSettings.SaveInstallRootSettings();

                // Clearing the flag and raising CanExecuteChanged only after the write succeeded
                // disables Save until the next edit.
                m_HasAnythingChanged = false;
                SaveCommand.RaiseCanExecuteChanged();
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.INFO, "Shared data path " + Settings.Default.SETTINGS_SAVED, null);
            }
            catch (SecurityException securityException)
            {
                // Security and access failures share one user message; only the log entry carries
                // the exception.
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, "Shared data path: " + Settings.Default.SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY, null);
                s_log.Warning("Security error during save", securityException);
            }
            catch (UnauthorizedAccessException unauthorizedException)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, "Shared data path: " + Settings.Default.SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY, null);
                s_log.Warning("Security error during save", unauthorizedException);
            }
            catch (Exception exception)
            {
                // Any other failure is logged as critical rather than as a warning.
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, "Shared data path: " + Settings.Default.UNRECOGNIZED_ERROR_SAVING_SETTINGS_TO_REGISTRY, null);
                s_log.CriticalError("Unknown error during save", exception);
            }
        }

        public void BrowseSharedDataPath()
        {
            // The dialog is disposed when the block ends; a cancelled dialog leaves SharedDataPath
            // untouched.
            using (FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog())
            {
            var result = folderBrowserDialog.ShowDialog();

            if (result == DialogResult.OK)
            {
                string path = folderBrowserDialog.SelectedPath;
                // Goes through the property setter, so the path is stored in application settings
                // and the screen is marked dirty. Whether the folder exists is checked only at
                // save time.
                SharedDataPath = path;
            }
            }
        }

        public string SharedDataPath
        {
            get
            {
                // Reads straight from the application settings, so there is no local copy to keep
                // in sync.
                return EApplication.GenericInstance.ApplicationSettings.SharedDataPath.Path;
            }

            set
            {
                // Any string, including a malformed one, is wrapped in an ASDirectory here;
                // validation waits until SaveSettingsToRegistry.
                ASDirectory directory = new ASDirectory(value);
                EApplication.GenericInstance.ApplicationSettings.SharedDataPath = directory;
                RaisePropertyChanged(() => SharedDataPath);
            }
        }

        public int InfoWarningBannerAutoTimeout
        {
            get
            {
                return EApplication.GenericInstance.ApplicationSettings.InfoWarningBannerAutoTimeoutSeconds;
            }

            set
            {
                // Written straight into application settings; nothing is persisted until
                // SaveSettingsToRegistry runs.
                EApplication.GenericInstance.ApplicationSettings.InfoWarningBannerAutoTimeoutSeconds = value;
                RaisePropertyChanged(() => InfoWarningBannerAutoTimeout);
            }
        }

        public RaimPredictionViewModel RaimPrediction
        {
            get
            {
                return m_RaimViewModel;
            }
        }

        public FlightAgendaViewModel FlightAgenda
        {
            get
            {
                return m_FlightAgendaViewModel;
            }
        }

        public RiskAssessmentViewModel RiskAssessment
        {
            get
            {
                return m_RiskAssessmentViewModel;
            }
        }

        public DocumentLayoutViewModel DocumentLayout
        {
            get
            {
                return m_DocumentLayoutViewModel;
            }
        }

        public FeaturesViewModel Features
        {
            get
            {
                return m_FeaturesViewModel;
            }
        }

        public CurrencyViewModel Currency
        {
            get
            {
                return m_CurrencyViewModel;
            }
        }

        public FuelPriceViewModel FuelPriceSettings
        {
            get
            {
                return m_FuelPriceViewModel;
            }
        }

        public IEnumerable<IAccount> Accounts
        {
            get
            {
                // Queried from the application settings and ordered by Name on every read, so the
                // sequence is rebuilt each time a binding reads it.
                return EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().OrderBy(a => a.Name);
            }
        }

        public IAccount SelectedAccount
        {
            get
            {
                return m_SelectedAccount;
            }

            set
            {
                // Re-selecting the current account does nothing, so the children are not reloaded.
                if (value != m_SelectedAccount)
                {
                    // Dismisses any warning left by an earlier rejected selection before the new
                    // value is judged.
                    CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageSelectedAccountGuid);
                    m_LastWarningMessageSelectedAccountGuid = Guid.Empty;

                    // An account whose name contains the marker is rejected. m_SelectedAccount and
                    // all children keep the previous account, and only a warning is shown; its id
                    // is kept so the next change removes it.
                    if (value != null && value.Name.Contains("MISSING SHARED FOLDER"))
                    {
                        m_LastWarningMessageSelectedAccountGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, string.Format("Corporate Data: NOT possible to select account {0}!!", value.Name), null);
                    }
                    else
                    {
                        // The configuration for the new account is reset before any child is given
                        // the account.
                        ConfigurationHelper.ResetConfiguration(value);

                        m_RaimViewModel.Account = value;
                        m_FlightAgendaViewModel.Account = value;
                        m_RiskAssessmentViewModel.Account = value;
                        m_DocumentLayoutViewModel.Account = value;
                        m_FeaturesViewModel.Account = value;
                        m_SelectedAccount = value;
                        m_CurrencyViewModel.Account = value;
                        m_FuelPriceViewModel.Account = value;

                        // Only AccountIsSelected is raised, and the dirty-flag handler ignores it;
                        // SelectedAccount itself raises no notification here.
                        RaisePropertyChanged(() => AccountIsSelected);
                    }
                }
            }
        }

        public bool AccountIsSelected
        {
            get
            {
                // Becomes true after the first accepted selection, because a rejected selection
                // never assigns m_SelectedAccount.
                return m_SelectedAccount != null;
            }
        }

        public RelayCommand SaveCommand
        {
            get;
            set;
        }

        public RelayCommand BrowseSharedDataPathCommand
        {
            get;
            set;
        }
    }
}
