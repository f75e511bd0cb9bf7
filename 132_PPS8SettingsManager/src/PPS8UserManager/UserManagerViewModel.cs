/*
 * View model behind the account and user editor of the settings manager. It reads installed
 * accounts and users from the application settings, shows them as observable lists, tracks unsaved
 * edits through property-changed handlers, and writes changes back through the same settings
 * object, including registry updates when running as administrator. The constructor must build
 * every command before the first account is selected, because the selection setters raise
 * CanExecuteChanged on those commands. Selecting an account reloads its users. Saving reloads both
 * lists and re-selects the account and user by id. Tab availability depends on administrator
 * rights and on shared folders existing.
 */
using System;
using GalaSoft.MvvmLight;
using SelnoTix.Domain.Users;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using System.Collections.ObjectModel;
using System.Linq;
using ASConfiguration;
using GalaSoft.MvvmLight.Command;
using System.Security.Principal;
using System.Windows;
using System.Configuration;
using PPS8SettingsManager.ViewModels;
using CErrorController;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.Utility.ASErrorHandling;

namespace PPS8UserManager
{
    /// <summary>
    /// Holds the current account and user selection, their unsaved flags, and the commands and
    /// child view models that the editor binds to.
    /// </summary>
    public class UserManagerViewModel : ViewModelBase
    {
        /// <summary>
        /// Shared logger for failures while deleting or saving accounts and users and while testing
        /// credentials.
        /// </summary>
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(UserManagerViewModel));

        /// <summary>
        /// Backing field of SelectedAccount; it stays null when the chosen account has no shared
        /// folder.
        /// </summary>
        private EAccount m_account;
        private RelayCommand m_SaveAccountCommand;
        private RelayCommand m_SaveUserCommand;
        private RelayCommand m_CreateAccountCommand;
        private RelayCommand m_CreateNewUserCommand;
        private EUser m_user;
        private ObservableCollection<EAccount> m_accounts;
        private ObservableCollection<EUser> m_users;
        /// <summary>
        /// True while the selected account has no pending edits. HandleAccountPropertyChanged
        /// clears it, and a save, a delete or a new selection sets it again.
        /// </summary>
        private bool m_hasCurrentAccountsBeenSaved = true;
        /// <summary>
        /// True while the selected user has no pending edits. HandleUserPropertyChanged clears it,
        /// and a save, a delete or a new selection sets it again.
        /// </summary>
        private bool m_hasCurrentUserBeenSaved = true;
        /// <summary>
        /// Set by the constructor from the service list or the config override.
        /// </summary>
        private bool m_IsAutoDispatchServiceInstalled = false;
        /// <summary>
        /// Read once in the constructor. It decides whether user removal and saving also update the
        /// registry and the HKLM system-user entries.
        /// </summary>
        private bool m_IsAdministrator;
        private PrinterSettingsViewModel m_PrinterSettingsViewModel;
        private BannerViewModel m_BannerViewModel;
        /// <summary>
        /// Id of the error notification raised for the last selected account that lacks a shared
        /// folder, so the next selection change can remove it. Guid.Empty when no such notification
        /// is showing.
        /// </summary>
        private Guid m_LastWarningMessageSelectedAccountGuid = Guid.Empty;

        public PrinterSettingsViewModel PrinterSettingsViewModel { get { return m_PrinterSettingsViewModel; } }
        public BannerViewModel BannerViewModel { get { return m_BannerViewModel; } }

        /// <summary>
        /// Exception message thrown and then matched by DeleteSelectedUser so that the credentials
        /// case gets its own message box.
        /// </summary>
        private const string m_MissingCredentials = "Missing administrator credentials to remove system user!";
        /// <summary>
        /// Suffix added to account names and to error messages when a shared folder is missing.
        /// </summary>
        private const string m_MissingSharedFolder = "MISSING SHARED FOLDER";

        /// <summary>
        /// Builds the state in a fixed order. It checks admin rights, initialises the application,
        /// creates the commands, loads the accounts and then selects the first one. Any exception
        /// is shown in a message box, and the object is still constructed with whatever fields were
        /// set before the failure.
        /// </summary>
        public UserManagerViewModel()
        {
            try
            {
                m_IsAdministrator = IsUserAdministrator();

                // Service detection: true when any installed Windows service is named
                // ASAutoDispatch.
                m_IsAutoDispatchServiceInstalled = System.ServiceProcess.ServiceController.GetServices().Any(s => s.ServiceName == "ASAutoDispatch");

                string configValue = System.Configuration.ConfigurationManager.AppSettings["EnableScheduledFlightPlanningTab"];
                // Config override: a value of "true" in any casing, after ToUpper, forces the flag
                // on even without the service.
                if (!string.IsNullOrEmpty(configValue) && configValue.ToUpper().Equals("TRUE"))
                {
                    m_IsAutoDispatchServiceInstalled = true;
                }

                // Initialize ManagerFactory
                ASConfiguration.EApplication.StartApplication(SelnoTix.Domain.ManagerFactory.MManagerFactory.Instance);
                // Initialize ViewModel
                m_PrinterSettingsViewModel = new PrinterSettingsViewModel();

                // The banner view model is built with a null argument.
                m_BannerViewModel = new BannerViewModel(null);

                m_CreateNewUserCommand = new RelayCommand(CreateNewUser, CanCreateNewUser);
                m_CreateAccountCommand = new RelayCommand(CreateNewAccount);
                // Save stays disabled until the selected account is valid and has unsaved edits.
                m_SaveAccountCommand = new RelayCommand(SaveAccount, () => CanSaveAccount());
                m_SaveUserCommand = new RelayCommand(SaveUser, CanSaveCurrentUser);
                TestUserCredentialsCommand = new RelayCommand(TestUserCredentials, () => SelectedUser != null);

                // Empty collections first, then the loaded account list replaces m_accounts before
                // the first selection is made.
                m_accounts = new ObservableCollection<EAccount>();
                m_users = new ObservableCollection<EUser>();

                // GetAccounts needs the application started on the lines above, since it reads
                // installed accounts from EApplication settings.
                m_accounts = GetAccounts();

                // DeleteAccountCommand must exist before SelectedAccount is assigned below,
                // because the setter raises its CanExecuteChanged.
                DeleteUserCommand = new RelayCommand(DeleteSelectedUser, () => SelectedUser != null);
                DeleteAccountCommand = new RelayCommand(DeleteSelectedAccount, CanDeleteAccount);

                // Runs the full SelectedAccount setter. The user list loads for the first account
                // by name, or the selection stays null if that account has no shared folder or the
                // list is empty.
                SelectedAccount = m_accounts.FirstOrDefault();

                ScheduledSettingsViewModel = new ViewModels.ScheduledViewModel();
                CorporateViewModel = new PPS8SettingsManager.ViewModels.CorporateDataViewModel();
                GroupDownloadViewModel = new PPS8SettingsManager.ViewModels.GroupDownloadViewModel();
                UserSettingsViewModel = new PPS8SettingsManager.ViewModels.UserSettingsViewModel();
                LiveUpdateProxyViewModel = new PPS8SettingsManager.ViewModels.LiveUpdateProxyViewModel();
                SqlSettingsViewModel = new PPS8SettingsManager.ViewModels.SqlSettingsViewModel();

                // One error notification is sent at startup when there are no installed accounts
                // or the shared data directory is missing.
                if (!ExistSharedFolders)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, $"{m_MissingSharedFolder}S!!", null);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
            }
        }

        /// <summary>
        /// Account fields are editable only with a selection and administrator rights. The
        /// SelectedAccount setter raises this property's change event whenever the selection
        /// changes.
        /// </summary>
        public bool ShouldAllowAccountEdit
        {
            get { return (SelectedAccount != null && IsAdministrator); }
        }

        public bool IsAdministrator
        {
            get { return m_IsAdministrator; }
        }

        public bool IsAutoDispatchServiceInstalled
        {
            get { return m_IsAutoDispatchServiceInstalled; }
        }

        /// <summary>
        /// Enabled only when shared folders exist and the process runs as administrator. Either
        /// condition alone returns false.
        /// </summary>
        public bool IsScheduledFlightPlanningTabEnabled
        {
            get
            {
                bool scheduledFlightTab = ExistSharedFolders;
                if (!IsAdministrator)
                    scheduledFlightTab = false;

                return scheduledFlightTab;
            }
        }

        public bool IsCorporateDataTabEnabled
        {
            get
            {
                bool corporateDataTab = ExistSharedFolders;
                if (!IsAdministrator)
                    corporateDataTab = false;

                return corporateDataTab;
            }
        }

        /// <summary>
        /// Null while the user is an administrator, so no tooltip is shown. Otherwise it returns
        /// the explanation for disabled controls.
        /// </summary>
        public string IsAdministratorToolTip
        {
            get
            {
                string toolTip = null;
                if (!IsAdministrator)
                    toolTip = "Disabled - Missing administrator credentials";

                return toolTip;
            }
        }

        public string ExistSharedFoldersgToolTip
        {
            get
            {
                string toolTip = null;
                if (!ExistSharedFolders)
                    toolTip = "Disabled - Missing shared folders";

                return toolTip;
            }
        }

        /// <summary>
        /// The shared-folder message wins over the administrator message. For example, an
        /// administrator with no shared folder gets "Disabled - Missing shared folders", and the
        /// result is null only when both checks pass.
        /// </summary>
        public string ScheduledFlightPlanningToolTip
        {
            get
            {
                string toolTip = IsAdministratorToolTip;
                if (!ExistSharedFolders)
                    toolTip = ExistSharedFoldersgToolTip;

                return toolTip;
            }
        }

        public string CorporateDataToolTip
        {
            get
            {
                string toolTip = IsAdministratorToolTip;
                if (!ExistSharedFolders)
                    toolTip = ExistSharedFoldersgToolTip;

                return toolTip;
            }
        }

        /// <summary>
        /// Queries the settings on every read. It returns false when no accounts are installed, or
        /// when the shared data directory resolved without an account does not exist.
        /// </summary>
        private bool ExistSharedFolders
        {
            get
            {
                if (EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().Count == 0)
                {
                    return false;
                }

                var sharedFolder = EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir((IAccount)null);
                if (!sharedFolder.Exists)
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Checks the account-specific default data directory. A null account counts as missing.
        /// </summary>
        private bool ExistSharedFolder(EAccount account)
        {
            if (account != null)
            {
                var sharedFolder = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.Default, account);
                if (sharedFolder.Exists)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// True when the current Windows identity is in the built-in Administrators role. Any
        /// exception, including access denial, is treated as not being an administrator.
        /// </summary>
        private bool IsUserAdministrator()
        {
            bool isAdmin;
            try
            {
                WindowsIdentity user = WindowsIdentity.GetCurrent();
                WindowsPrincipal principal = new WindowsPrincipal(user);
                isAdmin = principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (UnauthorizedAccessException)
            {
                isAdmin = false;
            }
            catch (Exception)
            {
                isAdmin = false;
            }
            return isAdmin;
        }

        /// <summary>
        /// Save is enabled only for a selected, valid user that has been edited since it was last
        /// selected or saved.
        /// </summary>
        private bool CanSaveCurrentUser()
        {
            return SelectedUser != null && SelectedUser.IsValid && !m_hasCurrentUserBeenSaved;
        }

        private bool CanSaveAccount()
        {
            return SelectedAccount != null && SelectedAccount.IsValid && !m_hasCurrentAccountsBeenSaved;
        }

        public object ScheduledSettingsViewModel { get; set; }

        public object CorporateViewModel { get; set; }

        public object GroupDownloadViewModel { get; set; }

        public object UserSettingsViewModel { get; set; }

        public object LiveUpdateProxyViewModel { get; set; }
        public object SqlSettingsViewModel { get; set; }

        /// <summary>
        /// An account can be deleted only when it has no installed users in settings and the
        /// visible Users list is also empty. Unsaved users added with CreateNewUser therefore also
        /// block deletion.
        /// </summary>
        private bool CanDeleteAccount()
        {
            return (SelectedAccount != null)
                && (EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(SelectedAccount).Count == 0 && Users.Count == 0);
        }

        /// <summary>
        /// Only a user already installed under the selected account is removed from settings. An
        /// unsaved new user is simply dropped when Users is reloaded below. Errors are reported in
        /// a message box.
        /// </summary>
        private void DeleteSelectedUser()
        {
            try
            {
                if (EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(SelectedAccount).Contains(SelectedUser))
                {
                    // Administrators remove with the flag set to true. Non-administrators may
                    // remove only non-system users and otherwise get the credentials exception.
                    if (m_IsAdministrator)
                        EApplication.GenericInstance.ApplicationSettings.RemoveUser(SelectedUser, true);
                    else
                    {
                        if (SelectedUser.SystemUser)
                            throw new Exception(m_MissingCredentials);
                        else
                            EApplication.GenericInstance.ApplicationSettings.RemoveUser(SelectedUser, false);
                    }
                }
                // The registry is rewritten only for administrators. Otherwise only the user store
                // is updated.
                if (m_IsAdministrator)
                    EApplication.GenericInstance.ApplicationSettings.UpdateRegistryUsers();
                else
                    EApplication.GenericInstance.ApplicationSettings.UpdateOnlyUsers();

                // Reloading from settings drops the deleted entry. Clearing the selection and the
                // saved flag leaves no pending edit behind.
                Users = this.GetUsers(SelectedAccount);
                SelectedUser = null;
                m_hasCurrentUserBeenSaved = true;

                // The user count and selection changed, so every command whose CanExecute depends
                // on them is requeried, including account deletion.
                DeleteUserCommand.RaiseCanExecuteChanged();
                CreateNewUserCommand.RaiseCanExecuteChanged();
                SaveUserCommand.RaiseCanExecuteChanged();
                DeleteAccountCommand.RaiseCanExecuteChanged();
            }
            catch (Exception e)
            {
                // The credentials case gets a captioned message box only. Any other failure is
                // also logged and sent as an error notification.
                if (e.Message.Contains(m_MissingCredentials))
                {
                    MessageBox.Show(e.Message, "Remove user");
                }
                else
                {
                    MessageBox.Show(e.Message);
                    s_Log.CriticalError("Unkwon error while deleting user", e);
                    CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, "An unkown error occurred while deleting user");
                }
            }
        }

        /// <summary>
        /// The check for remaining users is repeated here, so deletion never proceeds while
        /// settings still list users for the account. That case throws, and the throw ends in the
        /// generic error notification.
        /// </summary>
        private void DeleteSelectedAccount()
        {
            try
            {
                if (EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(SelectedAccount).Count > 0)
                {
                    throw new Exception("Account still exists for user!");
                }

                // Only accounts already installed are removed. An unsaved new account just
                // disappears when the list is reloaded.
                if (EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().Contains(SelectedAccount))
                {
                    EApplication.GenericInstance.ApplicationSettings.RemoveAccount(SelectedAccount);
                }

                EApplication.GenericInstance.ApplicationSettings.UpdateRegistryUsers();

                // The selection is cleared before reloading, so the setter detaches the property
                // handler and clears Users while the old instance is still current.
                SelectedAccount = null;
                Accounts = GetAccounts();
                m_hasCurrentAccountsBeenSaved = true;

                DeleteAccountCommand.RaiseCanExecuteChanged();
                CreateNewUserCommand.RaiseCanExecuteChanged();
                SaveAccountCommand.RaiseCanExecuteChanged();
            }
            catch (Exception e)
            {
                s_Log.CriticalError("Error while deleting account", e);
                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, "Unkown error while trying to delete account");
            }
        }

        /// <summary>
        /// A new account gets its shared data path and is added to settings. An existing account is
        /// re-registered in the shared folder and its info XML is regenerated. Both paths then
        /// refresh the installed accounts and the registry.
        /// </summary>
        private void SaveAccount()
        {
            try
            {
                if (!EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().Contains(SelectedAccount))
                {
                    SelectedAccount.Path = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(SelectedAccount);
                    EApplication.GenericInstance.ApplicationSettings.AddAccount(SelectedAccount);
                }
                else
                {
                    ASDirectory sharedFolder = EApplication.GenericInstance.ApplicationSettings.SharedDataPath;
                    ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AddAccountToSharedFolder(SelectedAccount, sharedFolder.Path, false);
                    ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GenerateAccountInfoXml(SelectedAccount);
                }

                EApplication.GenericInstance.ApplicationSettings.UpdateInstalledAccounts();
                EApplication.GenericInstance.ApplicationSettings.UpdateRegistryUsers();

                m_hasCurrentAccountsBeenSaved = true;

                SaveAccountCommand.RaiseCanExecuteChanged();
                DeleteAccountCommand.RaiseCanExecuteChanged();
                CreateNewUserCommand.RaiseCanExecuteChanged();

                // The id is captured before the reload because GetAccounts returns new instances.
                // The account is then found again by id, and FirstOrDefault yields null if it is
                // no longer listed.
                var accountId = SelectedAccount.AccountId;
                Accounts = GetAccounts();
                // Assigning a different instance runs the SelectedAccount setter, which reloads
                // Users and clears SelectedUser.
                SelectedAccount = Accounts.Where(a => a.AccountId == accountId).FirstOrDefault();

                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.INFO, "User account " + PPS8SettingsManager.Properties.Settings.Default.SETTINGS_SAVED);
            }
            catch (Exception e)
            {
                s_Log.CriticalError("Unkown error while trying to save account", e);
                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, "Unknown error while trying to save account");
            }
        }

        /// <summary>
        /// Users can be created only under a valid account with no unsaved edits, so a freshly
        /// created account must be saved first.
        /// </summary>
        private bool CanCreateNewUser()
        {
            if (SelectedAccount != null && SelectedAccount.IsValid && m_hasCurrentAccountsBeenSaved)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Credentials are checked against the control panel web service before anything is
        /// written. On failure a warning box is shown and nothing is saved.
        /// </summary>
        private void SaveUser()
        {
            try
            {
                if (!AreUserCredentialsValid(SelectedUser, false))
                {
                    return;
                }

                if (!EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(SelectedAccount).Contains(SelectedUser))
                {
                    EApplication.GenericInstance.ApplicationSettings.AddUser(SelectedUser);
                }

                // Administrators also maintain the HKLM system-user entries. Non-administrators
                // update only the user store, so the SystemUser flag is not written to HKLM in
                // that case.
                if (m_IsAdministrator)
                {
                    EApplication.GenericInstance.ApplicationSettings.UpdateRegistryUsers();

                    // Before the selected user is added as a system user, the first HKLM user
                    // found for the account is removed, even when that is the same user, which is
                    // then added again below.
                    if (SelectedUser.SystemUser)
                    {
                        if (EApplication.GenericInstance.ApplicationSettings.GetInstalledHKLMUsers(SelectedAccount).Any())
                        {
                            IUser systemUser = EApplication.GenericInstance.ApplicationSettings.GetInstalledHKLMUsers(SelectedAccount).First();
                            EApplication.GenericInstance.ApplicationSettings.RemoveHKLMUser(systemUser, false);
                        }

                        if (!EApplication.GenericInstance.ApplicationSettings.GetInstalledHKLMUsers(SelectedAccount).Contains(SelectedUser))
                        {
                            EApplication.GenericInstance.ApplicationSettings.AddHKLMUser(SelectedUser);
                        }
                    }
                    else
                    {
                        // A user no longer marked as system is taken out of the HKLM list if it
                        // was there.
                        if (EApplication.GenericInstance.ApplicationSettings.GetInstalledHKLMUsers(SelectedAccount).Contains(SelectedUser))
                        {
                            EApplication.GenericInstance.ApplicationSettings.RemoveHKLMUser(SelectedUser, false);
                        }
                    }
                    EApplication.GenericInstance.ApplicationSettings.UpdateRegistryHKLMUsers();
                }
                else
                {
                    EApplication.GenericInstance.ApplicationSettings.UpdateOnlyUsers();
                }

                // The flag is reset before the reload, so the Save command is disabled until the
                // next edit.
                m_hasCurrentUserBeenSaved = true;

                SaveUserCommand.RaiseCanExecuteChanged();

                // These ids are captured before the lists are reloaded.
                var accountId = SelectedAccount.AccountId;
                var userId = SelectedUser.Id;
                // Reloading replaces the collections with new objects from settings. The selected
                // account and user are looked up again by their ids.
                Accounts = GetAccounts();
                Users = this.GetUsers(SelectedAccount);
                // The account must be re-selected before the user, because a changed account
                // instance makes the setter set SelectedUser to null. Users may be null if the
                // account could not be selected again, hence the null-conditional lookup.
                SelectedAccount = Accounts.Where(a => a.AccountId == accountId).FirstOrDefault();
                SelectedUser = Users?.FirstOrDefault(u => object.Equals(u.Id, userId));

                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.INFO, "User " + PPS8SettingsManager.Properties.Settings.Default.SETTINGS_SAVED);                
            }
            catch (Exception e)
            {
                s_Log.Warning("Unkown error while trying to save user", e);
                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, "Unknown error while trying to save user");
            }
        }

        /// <summary>
        /// The new user is added only to the visible list, not to settings, until SaveUser runs.
        /// Account deletion is requeried because the list is no longer empty.
        /// </summary>
        private void CreateNewUser()
        {
            EUser user = new EUser(SelectedAccount);
            Users.Add(user);
            SelectedUser = user;
            DeleteAccountCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// The saved flag is cleared after the selection, because the SelectedAccount setter resets
        /// it to true. This enables Save and blocks CreateNewUser until the account is saved.
        /// </summary>
        private void CreateNewAccount()
        {
            EAccount account = new EAccount();
            account.Name = "New Account";
            Accounts.Add(account);
            SelectedAccount = account;
            m_hasCurrentAccountsBeenSaved = false;
        }

        public ObservableCollection<EAccount> Accounts
        {
            get { return m_accounts; }
            set
            {
                m_accounts = value;
                RaisePropertyChanged(() => Accounts);
            }
        }

        /// <summary>
        /// Returns a fresh list of installed accounts sorted by name. Accounts without a shared
        /// folder are renamed in place, so "Alpha" becomes "Alpha - MISSING SHARED FOLDER".
        /// </summary>
        private ObservableCollection<EAccount> GetAccounts()
        {
            var accounts = new ObservableCollection<EAccount>();
            foreach (var account in EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().OrderBy(a => a.Name))
            {
                var eaccount = account as EAccount;
                if (!ExistSharedFolder(eaccount))
                    eaccount.Name = $"{account.Name} - {m_MissingSharedFolder}";
                accounts.Add(eaccount);
            }
            return accounts;
        }

        /// <summary>
        /// The setter reverts every change to a saved state, moves the change handler from the old
        /// account to the new one, and replaces any earlier missing-folder notification. An account
        /// with no shared folder is not kept: the selection and Users become null and an error
        /// notification is sent. Change events are raised in either case, so bound views pick up
        /// the null.
        /// </summary>
        public EAccount SelectedAccount
        {
            get { return m_account; }
            set
            {
                if (value != m_account)
                {
                    // The initial value should be true
                    m_hasCurrentAccountsBeenSaved = true;
                    m_SaveAccountCommand.RaiseCanExecuteChanged();

                    if (m_account != null)
                    {
                        m_account.PropertyChanged -= this.HandleAccountPropertyChanged;
                    }

                    CErrorController.CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageSelectedAccountGuid);
                    m_LastWarningMessageSelectedAccountGuid = Guid.Empty;

                    if (value != null && !ExistSharedFolder(value))
                    {
                        string name = value.Name;
                        // The suffix is added only if GetAccounts has not already added it, so the
                        // message never repeats it.
                        if (!name.Contains(m_MissingSharedFolder))
                            name = $"{value.Name} - {m_MissingSharedFolder}";
                        m_LastWarningMessageSelectedAccountGuid = CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR,
                                $"Account {name}!!");
                        m_account = null;
                        Users = null;
                    }
                    else
                    { 
                        m_account = value;
                    
                        if (SelectedAccount != null)
                        {                        
                            m_CreateNewUserCommand.RaiseCanExecuteChanged();
                            // Users load before SelectedUser is cleared, and the handler is
                            // attached last, so none of this setup counts as an edit.
                            Users = GetUsers(SelectedAccount);
                            SelectedUser = null;

                            SelectedAccount.PropertyChanged += this.HandleAccountPropertyChanged;
                        }
                        else
                        {
                            Users = null;
                        }
                    }

                    RaisePropertyChanged(() => SelectedAccount);
                    RaisePropertyChanged(() => ShouldAllowAccountEdit);
                    RaisePropertyChanged(() => Users);
                    DeleteAccountCommand.RaiseCanExecuteChanged();                    
                }
            }
        }

        #region Event handlers

        /// <summary>
        /// Any property change on the user or on its UserName object marks the user as unsaved and
        /// requeries Save and Test.
        /// </summary>
        private void HandleUserPropertyChanged(object sender, EventArgs args)
        {
            m_hasCurrentUserBeenSaved = false;
            m_SaveUserCommand.RaiseCanExecuteChanged();

            TestUserCredentialsCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Any property change on the selected account marks it unsaved, which enables Save and,
        /// through CanCreateNewUser, blocks creating users.
        /// </summary>
        private void HandleAccountPropertyChanged(object sender, EventArgs args)
        {
            m_hasCurrentAccountsBeenSaved = false;
            m_SaveAccountCommand.RaiseCanExecuteChanged();
        }

        #endregion

        /// <summary>
        /// The setter treats each new selection as saved, detaches both handlers from the old user,
        /// and attaches them to the new one. UserName raises its own change events, so it needs a
        /// separate subscription.
        /// </summary>
        public EUser SelectedUser
        {
            get { return m_user; }
            set
            {
                if (value != m_user)
                {
                    // The initial value should be true
                    m_hasCurrentUserBeenSaved = true;
                    m_SaveUserCommand.RaiseCanExecuteChanged();

                    if (m_user != null)
                    {
                        m_user.PropertyChanged -= this.HandleUserPropertyChanged;
                        m_user.UserName.PropertyChanged -= this.HandleUserPropertyChanged;
                    }

                    m_user = value;
                    RaisePropertyChanged(() => SelectedUser);

                    TestUserCredentialsCommand.RaiseCanExecuteChanged();
                    DeleteUserCommand.RaiseCanExecuteChanged();

                    if (value != null)
                    {
                        SelectedUser.UserName.PropertyChanged += this.HandleUserPropertyChanged;
                        SelectedUser.PropertyChanged += this.HandleUserPropertyChanged;
                    }
                }
            }
        }

        public RelayCommand TestUserCredentialsCommand { get; set; }

        /// <summary>
        /// Interactive test that shows a message box for both success and failure. Exceptions from
        /// the service call are logged and sent as an error notification.
        /// </summary>
        public void TestUserCredentials()
        {
            try
            {
                AreUserCredentialsValid(SelectedUser);
            }
            catch (Exception e)
            {
                s_Log.Warning("Unknown error while trying to test user credentials", e);
                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, "Unknown error while trying to test user credentials");
            }
        }

        /// <summary>
        /// A null user is invalid without calling the service. The success box can be suppressed,
        /// but a failure always shows the warning box.
        /// </summary>
        public bool AreUserCredentialsValid(IUser user, bool showMessageBox = true)
        {
            bool valid = user != null && SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetControlPanelService().ValidateUserCredentials(user);
            if (valid)
            {
                if (showMessageBox)
                    MessageBox.Show("Username/Password OK!", "Username/Password Test", MessageBoxButton.OK, MessageBoxImage.Information);
            }
            else
            {
                MessageBox.Show("Username/Password verification failed!!", "Username/Password Test", MessageBoxButton.OK, MessageBoxImage.Warning);
            }

            return valid;
        }

        public ObservableCollection<EUser> Users
        {
            get { return m_users; }
            set
            {
                m_users = value;
                RaisePropertyChanged(() => Users);
            }
        }

        /// <summary>
        /// Builds fresh user entries for the account, sorted by login name. SystemUser is reset to
        /// false and then set to true only when the account's HKLM list contains the user, so the
        /// flag always matches the HKLM list at load time.
        /// </summary>
        private ObservableCollection<EUser> GetUsers(EAccount account)
        {
            var users = new ObservableCollection<EUser>();
            var systemUsers = EApplication.GenericInstance.ApplicationSettings.GetInstalledHKLMUsers(account);
            foreach (var user in EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(account).OrderBy(u => u.UserName.UserName))
            {
                var euser = user as EUser;
                euser.SystemUser = false;
                if (systemUsers.Any() && systemUsers.Contains(user))
                    euser.SystemUser = true;

                users.Add(euser);
            }
            return users;
        }

        public RelayCommand DeleteAccountCommand { get; set; }

        public RelayCommand DeleteUserCommand { get; set; }

        public RelayCommand SaveAccountCommand
        {
            get { return m_SaveAccountCommand; }
        }

        public RelayCommand SaveUserCommand
        {
            get { return m_SaveUserCommand; }
        }

        /// <summary>
        /// Exposes the command that adds an unsaved "New Account" entry and selects it.
        /// </summary>
        public RelayCommand CreatNewAccountCommand
        {
            get { return m_CreateAccountCommand; }
        }

        public RelayCommand CreateNewUserCommand
        {
            get { return m_CreateNewUserCommand; }
        }
    }
}
