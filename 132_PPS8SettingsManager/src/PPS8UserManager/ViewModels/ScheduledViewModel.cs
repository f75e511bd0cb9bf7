/*
 * View model that lets the user choose which installed accounts are active auto-upload accounts,
 * save that choice through the application settings, and migrate legacy scheduled flight planning
 * settings for them. The active accounts are split over two lists: ToMigrateAutoUploadAccounts for
 * those the validator reports as not yet migrated, and MigratedAutoUploadAccounts for the rest.
 * The Enable/Disable...ToMigrate helpers keep both lists in step and reset the flag that gates
 * MigrateSettingsCommand. Any PropertyChanged marks the model dirty and re-queries the CanExecute
 * of every command.
 */
using System.Linq;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using PPS8SettingsManager.Properties;
using PPS8SettingsManager.ViewModels;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Configuration;
using SelnoTix.Utility.ASErrorHandling;
using PPS8SettingsManager.Exceptions;
using PPS8SettingsMigrationTool;
using PPS8SettingsMigrationTool.Interfaces;
using PPS8SettingsMigrationTool.LegacyDataReader.ScheduledFlightPlanningSettings;
using PPS8SettingsMigrationTool.MigrationHandler.ScheduledFlightPlanningSettings;
using PPS8SettingsMigrationTool.Validator.ScheduledFlightPlanningSettings;
using Settings = PPS8SettingsManager.Properties.Settings;

namespace PPS8UserManager.ViewModels
{

    public class ScheduledViewModel : ViewModelBase
    {
        /// <summary>
        /// Logger for failures while saving, migrating or opening the settings endpoint.
        /// </summary>
        private ASLog s_log = ASLogManager.Instance.GetLogger(typeof(ScheduledViewModel));

        /// <summary>
        /// Item selected in the active list; this is what DisableAccountForAutoUpload removes.
        /// </summary>
        private IAccount                        m_SelectedActiveAutoUploadAccount;
        /// <summary>
        /// Backing list for ActiveAutoUploadAccounts, created on first read.
        /// </summary>
        private ObservableCollection<IAccount>  m_ActiveAutoUploadAccounts;

        /// <summary>
        /// Dirty flag and the CanExecute of SaveCommand: set by the PropertyChanged handler wired
        /// in the constructor, cleared only after a save succeeds.
        /// </summary>
        private bool hasAnythingChanged = false;

        /// <summary>
        /// Queried anew from application settings on every read and sorted by name; nothing is kept
        /// here.
        /// </summary>
        public IEnumerable<IAccount> Accounts { get { return EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().OrderBy(a => a.Name); } }
        /// <summary>
        /// Accounts the stored settings mark as active auto upload, read fresh each time; the save
        /// uses it to reset the previously stored state.
        /// </summary>
        public IEnumerable<IAccount> ActiveAccounts { get { return EApplication.GenericInstance.ApplicationSettings.GetInstalledActiveAutoUploadAccounts().OrderBy(a => a.Name); } }

        /// <summary>
        /// One instance, created in the constructor, is shared by the migrated-state check and by
        /// every migration handler.
        /// </summary>
        private PPS8SettingsMigrationTool.Validator.ScheduledFlightPlanningSettings.ScheduledFlightPlanningSettingsMigrationValidator ScheduledFlightPlanningSettingsMigrationValidator { get; }


        private ObservableCollection<IAccount> m_ToMigrateAutoUploadAccounts;
        private ObservableCollection<IAccount> m_MigratedAutoUploadAccounts;

        /// <summary>
        /// Pending accounts, created on first read; assigning a new list raises PropertyChanged and
        /// so also sets the dirty flag.
        /// </summary>
        public ObservableCollection<IAccount> ToMigrateAutoUploadAccounts
        {
            get
            {
                if (m_ToMigrateAutoUploadAccounts == null) {
                    m_ToMigrateAutoUploadAccounts = new ObservableCollection<IAccount>();
                }
                return m_ToMigrateAutoUploadAccounts;
            }
            set
            {
                this.m_ToMigrateAutoUploadAccounts = value;
                RaisePropertyChanged(() => ToMigrateAutoUploadAccounts);
            }
        }

        /// <summary>
        /// Accounts the validator reported as migrated, created on first read; assigning raises
        /// PropertyChanged like the other lists.
        /// </summary>
        public ObservableCollection<IAccount> MigratedAutoUploadAccounts
        {
            get
            {
                if (m_MigratedAutoUploadAccounts == null) {
                    m_MigratedAutoUploadAccounts = new ObservableCollection<IAccount>();
                }
                return m_MigratedAutoUploadAccounts;
            }
            set
            {
                this.m_MigratedAutoUploadAccounts = value;
                RaisePropertyChanged(() => MigratedAutoUploadAccounts);
            }
        }

        /// <summary>
        /// Looks only at the first HKLM user returned for the account. With no such user it reports
        /// not migrated, so the account is filed as pending and
        /// MigrateScheduledFlightPlanningSettings later throws for it.
        /// </summary>
        private bool HasScheduledFlightPlanningSettingsBeenMigratedForAccount(IAccount account)
        {
            // Default users are prio - so get them first
            var user = EApplication.GenericInstance.ApplicationSettings.GetInstalledHKLMUsers(account).FirstOrDefault();
            if (user == null) {
                return false;
            }

            // Same single-user shape that MigrateScheduledFlightPlanningSettings builds, so the
            // check and the migration look at the same user.
            var accountToMigrate = new AccountToMigrate(account, new List<IUser> { user });
            return ScheduledFlightPlanningSettingsMigrationValidator.HasSettingBeenMigrated(accountToMigrate);
        }

        private void SetHasScheduledFlightPlanningSettingsBeenMigrated(IAccount account)
        {
            try {
                EApplication.GenericInstance.ApplicationSettings.GenerateAccountInfoXml(account);
                EApplication.GenericInstance.ApplicationSettings.UpdateInstalledAccounts();
                EApplication.GenericInstance.ApplicationSettings.UpdateRegistryUsers();
            }
            catch (Exception ex) {
                throw new Exception($"Problems with setting of HasScheduledFlightPlanningSettingsBeenMigrated in account {account.Name} - {ex.Message}");
            }
        }

        /// <summary>
        /// Files the account in one of the two lists by asking the validator and skips it if it is
        /// already there. It never removes the account from the other list, so moving an account
        /// needs DisableAutoUploadAccountToMigrate first, as MigrateSettings does.
        /// </summary>
        private void EnableAutoUploadAccountToMigrate(IAccount account)
        {
            if (HasScheduledFlightPlanningSettingsBeenMigratedForAccount(account)) {
                if (!MigratedAutoUploadAccounts.Contains(account)) {
                    MigratedAutoUploadAccounts.Add(account);
                }
            }
            else {
                // Add to move to migrated listview
                if (!ToMigrateAutoUploadAccounts.Contains(account)) {
                    ToMigrateAutoUploadAccounts.Add(account);
                }
            }
            // Only updates the field. MigrateSettingsCommand sees the new value at its next
            // CanExecute query, e.g. one pending account gives true, and removing it gives 0 > 0,
            // false.
            m_SettingsToMigrate = ToMigrateAutoUploadAccounts.Count > 0;
        }

        /// <summary>
        /// Removes the account from whichever list holds it and recomputes the migrate flag; an
        /// unlisted account changes nothing.
        /// </summary>
        private void DisableAutoUploadAccountToMigrate(IAccount account)
        {
            if (MigratedAutoUploadAccounts.Contains(account)) {
                MigratedAutoUploadAccounts.Remove(account);
            }
            if (ToMigrateAutoUploadAccounts.Contains(account)) {
                ToMigrateAutoUploadAccounts.Remove(account);
            }
            m_SettingsToMigrate = ToMigrateAutoUploadAccounts.Count > 0;
        }

        /// <summary>
        /// Working copy of the active list; adding or removing items here is not stored until
        /// SaveSettingsToRegistry. Item changes raise only CollectionChanged, not this view model's
        /// PropertyChanged, so they alone do not set the dirty flag.
        /// </summary>
        public ObservableCollection<IAccount> ActiveAutoUploadAccounts
        {
            get
            {
                if (m_ActiveAutoUploadAccounts == null) {
                    m_ActiveAutoUploadAccounts = new ObservableCollection<IAccount>();
                }
                return m_ActiveAutoUploadAccounts;
            }
            set
            {
                this.m_ActiveAutoUploadAccounts = value;
                RaisePropertyChanged(() => ActiveAutoUploadAccounts);
            }
        }
        /// <summary>
        /// Starts the address from app setting ScheduledflightplanningSettingsEndpointAddress with
        /// Process.Start; any exception while reading or starting it is shown to the user and
        /// logged as critical.
        /// </summary>
        private void LaunchAutoDispatchSettings()
        {
            try {
                string scheduledflightplanningSettingsEndpointAddress = ConfigurationManager.AppSettings["ScheduledflightplanningSettingsEndpointAddress"];
                System.Diagnostics.Process.Start(scheduledflightplanningSettingsEndpointAddress);
            }
            catch (Exception ex) {
                string erMsg = $"Scheduled Flight Planning - {Settings.Default.FailedToOpenSettings}";
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, erMsg);
                s_log.CriticalError(erMsg, ex);
            }
        }


        /// <summary>
        /// CanExecute of MigrateSettingsCommand: true while ToMigrateAutoUploadAccounts is
        /// non-empty, recomputed by the two ToMigrate helpers.
        /// </summary>
        private bool m_SettingsToMigrate = false;

        /// <summary>
        /// Order matters: the validator must exist before InitializeAccounts asks it about each
        /// account, and every command must exist before the PropertyChanged handler is attached,
        /// since the handler calls RaiseCanExecuteChanged on each.
        /// </summary>
        public ScheduledViewModel()
        {
            ScheduledFlightPlanningSettingsMigrationValidator = new ScheduledFlightPlanningSettingsMigrationValidator();
            InitializeAccounts();

            // Save stays disabled until some property change sets the dirty flag.
            SaveCommand                  = new RelayCommand(SaveSettingsToRegistry, () => hasAnythingChanged);
            SettingCommand               = new RelayCommand(LaunchAutoDispatchSettings);
            EnableAccountForAutoUploadCommand   = new RelayCommand(EnableAccountForAutoUpload, () => EnableAccountForAutoUploadCanExecute);
            DisableAccountForAutoUploadCommand  = new RelayCommand(DisableAccountForAutoUpload, () => DisableAccountForAutoUploadCanExecute);
            MigrateSettingsCommand       = new RelayCommand(MigrateSettings, () => m_SettingsToMigrate);
            // Any property change, including a new selection, marks the model dirty and refreshes
            // the enabled state of all four commands with a CanExecute.
            PropertyChanged += (o, e) => { hasAnythingChanged = true; SaveCommand.RaiseCanExecuteChanged(); EnableAccountForAutoUploadCommand.RaiseCanExecuteChanged(); DisableAccountForAutoUploadCommand.RaiseCanExecuteChanged(); MigrateSettingsCommand.RaiseCanExecuteChanged(); };
        }

        /// <summary>
        /// Stores the active list, then clears the dirty flag. Security and access exceptions get
        /// the registry permission message, anything else a generic one; on every failure the flag
        /// stays set, so Save stays enabled for a retry.
        /// </summary>
        public void SaveSettingsToRegistry()
        {
            try {
                SaveActiveAutoUploadAccounts();

                // Must come after the save, because SaveActiveAutoUploadAccounts can replace
                // ActiveAutoUploadAccounts, whose PropertyChanged sets the flag back to true.
                hasAnythingChanged = false;
                SaveCommand.RaiseCanExecuteChanged();

                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info, $"Scheduled Flight Planning {Settings.Default.SETTINGS_SAVED}"); 
            }
            catch (System.Security.SecurityException ex) {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Scheduled Flight Planning: {Settings.Default.SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY}");
                s_log.Warning("Security error during save", ex);
            }
            catch (UnauthorizedAccessException ex) {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Scheduled Flight Planning: {Settings.Default.SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY}");
                s_log.Warning("Security error during save", ex);
            }
            catch (Exception ex) {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Scheduled Flight Planning: {Settings.Default.UNRECOGNIZED_ERROR_SAVING_SETTINGS_TO_REGISTRY}");
                s_log.CriticalError("Unknown error during save", ex);
            }
        }

        /// <summary>
        /// Two passes: each account stored as active is first written back inactive, then each
        /// account in the working list is written active, so accounts removed from the list end up
        /// inactive. Only accounts still among the installed ones get their account XML written.
        /// Example: stored {A,B} and list {B,C}: A and B are written false, then B and C true.
        /// </summary>
        private void SaveActiveAutoUploadAccounts()
        {
            // Save all Accounts with IsActiveAutoUploadAccount = false
            foreach (IAccount account in ActiveAccounts) {
                account.IsActiveAutoUploadAccount = false;
                if(EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().Contains(account)) {
                    EApplication.GenericInstance.ApplicationSettings.GenerateAccountInfoXml(account);
                }
            }

            // Save all ActiveAutoUploadAccounts with IsActiveAutoUploadAccount = true
            if (ActiveAutoUploadAccounts != null && ActiveAutoUploadAccounts.Count > 0) {
                var accounts = new List<IAccount>();
                foreach (var account in ActiveAutoUploadAccounts) {
                    account.IsActiveAutoUploadAccount = true;
                    if (EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().Contains(account)) {
                        EApplication.GenericInstance.ApplicationSettings.GenerateAccountInfoXml(account);
                    }
                    accounts.Add(account);
                    // Re-files each saved account in the migrate lists by the validator's current
                    // answer.
                    EnableAutoUploadAccountToMigrate(account);
                }
                // Sort active accounts by name
                ActiveAutoUploadAccounts = new ObservableCollection<IAccount>(accounts.OrderBy(a => a.Name));
            }
            else if(DefaultAutoUploadAccount != null) {
                // Set DefaultAutoUploadAccount to active if no other account is active
                DefaultAutoUploadAccount.IsActiveAutoUploadAccount = true;
                if (EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().Contains(DefaultAutoUploadAccount)) {
                    EApplication.GenericInstance.ApplicationSettings.GenerateAccountInfoXml(DefaultAutoUploadAccount);
                }
            }

            // Refreshed after all writes; Accounts and ActiveAccounts read these settings later.
            EApplication.GenericInstance.ApplicationSettings.UpdateInstalledAccounts();
            EApplication.GenericInstance.ApplicationSettings.UpdateRegistryUsers();
        }

        /// <summary>
        /// Adds DefaultAutoUploadAccount, not the selected list item, to the working list and sets
        /// its flag in memory only. Setting IsActiveAutoUploadAccount raises PropertyChanged, which
        /// enables Save.
        /// </summary>
        private void EnableAccountForAutoUpload()
        {
            if (DefaultAutoUploadAccount == null) {
                return;
            }
            if (!ActiveAutoUploadAccounts.Contains(DefaultAutoUploadAccount)) {
                IsActiveAutoUploadAccount = true;
                ActiveAutoUploadAccounts.Add(DefaultAutoUploadAccount);
            }
            // Runs even when the account was already listed, so its migrate-list place is
            // refreshed.
            EnableAutoUploadAccountToMigrate(DefaultAutoUploadAccount);
        }

        /// <summary>
        /// Removes the selected account from the working list and both migrate lists; its stored
        /// flag is reset only by the next save's first pass. Whenever accounts remain, the default
        /// then becomes the first of them, whether or not the removed one was the default; an empty
        /// list leaves the default null if it was the removed account.
        /// </summary>
        private void DisableAccountForAutoUpload()
        {
            if (SelectedActiveAutoUploadAccount == null || ActiveAutoUploadAccounts == null || !ActiveAutoUploadAccounts.Contains(SelectedActiveAutoUploadAccount)) {
                return;
            }
            if (DefaultAutoUploadAccount == SelectedActiveAutoUploadAccount) {
                // The setter stores null in the settings and also removes any earlier warning.
                DefaultAutoUploadAccount = null;
            }
            DisableAutoUploadAccountToMigrate(SelectedActiveAutoUploadAccount);
            ActiveAutoUploadAccounts.Remove(SelectedActiveAutoUploadAccount);

            if (ActiveAutoUploadAccounts.Count > 0) {
                // Set first AutoUploadAccounts account to DefaultAutoUploadAccount
                DefaultAutoUploadAccount = ActiveAutoUploadAccounts[0];
            }
        }

        /// <summary>
        /// Enabling needs a default account to add.
        /// </summary>
        protected bool EnableAccountForAutoUploadCanExecute
        {
            get {
                if (DefaultAutoUploadAccount == null) {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Checks only for a selection in a non-empty list; DisableAccountForAutoUpload itself
        /// checks membership.
        /// </summary>
        protected bool DisableAccountForAutoUploadCanExecute
        {
            get {
                if (ActiveAutoUploadAccounts == null || SelectedActiveAutoUploadAccount == null || ActiveAutoUploadAccounts.Count == 0) {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Seeds the working list and both migrate lists from the stored active accounts; an
        /// account seen twice is listed once.
        /// </summary>
        private void InitializeAccounts()
        {
            var activeAccounts = ActiveAccounts;
            if (activeAccounts != null) {                
                foreach (IAccount account in activeAccounts) {
                    if (!ActiveAutoUploadAccounts.Contains(account)) {
                        ActiveAutoUploadAccounts.Add(account);
                    }
                    EnableAutoUploadAccountToMigrate(account);
                }         
            }
        }

        /// <summary>
        /// Id of the warning shown for a refused default, so the next assignment can remove it;
        /// Guid.Empty when there is none.
        /// </summary>
        private Guid m_LastWarningMessageSelectedAccountGuid = Guid.Empty;

        /// <summary>
        /// Reads and writes the default through application settings, with no field here. A name
        /// containing "MISSING SHARED FOLDER" is refused: the stored default stays unchanged and an
        /// error is shown, its id kept for removal. PropertyChanged is raised either way, so a
        /// bound view reads back the unchanged value.
        /// </summary>
        public IAccount DefaultAutoUploadAccount
        {
            get { return ASConfiguration.EApplication.GenericInstance.ApplicationSettings.DefaultAutoUploadAccount; }
            set
            {
                // Each assignment first removes the last warning, so at most one is shown.
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageSelectedAccountGuid);
                m_LastWarningMessageSelectedAccountGuid = Guid.Empty;
                if (value != null && value.Name.Contains("MISSING SHARED FOLDER"))
                {
                    m_LastWarningMessageSelectedAccountGuid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error,
                        $"Scheduled Flight Planning: NOT possible to select Auto upload account {value.Name}!!");
                }
                else
                {
                    ASConfiguration.EApplication.GenericInstance.ApplicationSettings.DefaultAutoUploadAccount = value;
                }
                RaisePropertyChanged(() => DefaultAutoUploadAccount);
            }
        }

        /// <summary>
        /// Forwards to DefaultAutoUploadAccount's flag, so it needs a default to be set;
        /// EnableAccountForAutoUpload checks for one before writing.
        /// </summary>
        public bool IsActiveAutoUploadAccount
        {
            get { return DefaultAutoUploadAccount.IsActiveAutoUploadAccount; }
            set {
                DefaultAutoUploadAccount.IsActiveAutoUploadAccount = value;
                RaisePropertyChanged(() => IsActiveAutoUploadAccount);
            }
        }

        /// <summary>
        /// Fixed labels for the enable and disable commands.
        /// </summary>
        public String EnableAccountForAutoUploadText { get { return ">"; } }
        public String DisableAccountForAutoUploadText { get { return "<"; } }

        public RelayCommand SaveCommand { get; set; }

        public RelayCommand SettingCommand { get; set; }

        /// <summary>
        /// Setting it raises PropertyChanged, which re-evaluates
        /// DisableAccountForAutoUploadCommand.
        /// </summary>
        public IAccount SelectedActiveAutoUploadAccount
        {
            get { return m_SelectedActiveAutoUploadAccount; }
            set { m_SelectedActiveAutoUploadAccount = value;
                RaisePropertyChanged(() => SelectedActiveAutoUploadAccount); }
        }

        public RelayCommand EnableAccountForAutoUploadCommand { get; set; }

        public RelayCommand DisableAccountForAutoUploadCommand { get; set; }

        public RelayCommand MigrateSettingsCommand { get; set; }

        /// <summary>
        /// Migrates each pending account in turn and re-files them only after the loop, since the
        /// list can't change while it is enumerated. An exception from any account ends the loop
        /// before re-filing, so accounts already migrated stay pending until re-filed; trying again
        /// skips them, as the validator then reports them migrated. The catches map exception types
        /// to user messages.
        /// </summary>
        public void MigrateSettings()
        {
            try {
                // Iterate over accounts to plan - and enable each account
                var orgMigrated = new ObservableCollection<IAccount>();
                foreach (IAccount account in ToMigrateAutoUploadAccounts) {
                    MigrateScheduledFlightPlanningSettings(account);
                    orgMigrated.Add(account);
                }
                // Move the non "ToMigrate" accounts to their current list
                foreach (IAccount account in orgMigrated) {
                    DisableAutoUploadAccountToMigrate(account);
                    EnableAutoUploadAccountToMigrate(account);
                }

                // Try to disable settings migrate control
                MigrateSettingsCommand.RaiseCanExecuteChanged();
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info, $"Scheduled Flight Planning settings have been migrated");
            }
            catch (System.Security.SecurityException ex) {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Scheduled Flight Planning: Cannot migrate settings. Please check that the application has administrator privileges");
                s_log.Warning("Security error during migration", ex);
            }
            catch (UnauthorizedAccessException ex) {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Scheduled Flight Planning:  Cannot migrate settings. Please check that the application has administrator privileges");
                s_log.Warning("Security error during migration", ex);
            }
            catch (ASAutoDispatchUserException ex) {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Scheduled Flight Planning: {ex.Message}");
                s_log.CriticalError("Scheduled Flight Planning error during migration", ex);
            }
            catch (Exception ex) {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Scheduled Flight Planning: Unrecognized error when migrate settings");
                s_log.CriticalError("Unknown error during migration", ex);
            }
        }

        /// <summary>
        /// Uses the same single HKLM user as the migrated check and throws
        /// ASAutoDispatchUserException without one; MigrateSettings shows that message as it is. A
        /// failed validation throws, and Migrate runs only when validation reports the settings not
        /// yet migrated, so repeating this for a migrated account writes nothing.
        /// </summary>
        private void MigrateScheduledFlightPlanningSettings(IAccount account)
        {
            var user = EApplication.GenericInstance.ApplicationSettings.GetInstalledHKLMUsers(account).FirstOrDefault();
            if (user == null) {
                throw new ASAutoDispatchUserException($"AutoDispatch user NOT specified for Active Auto Upload account - {account.Name}!");
            }

            var accountToMigrate                            = new AccountToMigrate(account, new List<IUser> { user });  // Only try to migrate for default user
            var dataReader                                  = new LegacyScheduledFlightPlanningSettingsDataReader();    // OLD from registry
            var migrator                                    = new ScheduledFlightPlanningSettingsMigrationHandler(dataReader, ScheduledFlightPlanningSettingsMigrationValidator); // PPS8 to account xml'er

            var validationResult = migrator.Validate(accountToMigrate);
            if (!validationResult.IsSuccess) {
                throw new Exception($"Problems with validate of ScheduledFlightPlanningSettings - {validationResult.Error}");
            }
            if (!validationResult.HasSettingBeenMigrated) {
                var migrateResult = migrator.Migrate(accountToMigrate);
                if (!migrateResult.IsSuccess) {
                    throw new Exception($"Problems with migrate of ScheduledFlightPlanningSettings - {migrateResult.Error}");
                }
            }
        }
    }
}
