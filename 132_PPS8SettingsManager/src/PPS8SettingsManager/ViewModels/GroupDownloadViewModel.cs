/*
 * Drives a settings screen that moves accounts between an installed list and a
 * group-download-enabled list, then saves the enabled list as group-download settings. The
 * constructor loads settings from MGroupDownloadSettingsManager, or builds defaults if none load,
 * and maps the saved user entries into m_UserProfileSettings. It then fills both lists sorted by
 * name, leaving out of the installed list any account that is already enabled. Four relay commands
 * move one or all accounts between the lists, and any later property change marks the screen as
 * changed and re-checks every command. Saving writes the enabled list back into the "All" profile
 * by ICAO_ID and merges it with the other saved users.
 */
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.Configurations.Mediator.Settings;
using SelnoTix.Utility.ASErrorHandling;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using PPS8SettingsManager.Properties;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Security.Principal;

namespace PPS8SettingsManager.ViewModels
{
	public class GroupDownloadViewModel : ViewModelBase
	{
		/// <summary>
		/// Id of the warning shown after an account marked "MISSING SHARED FOLDER" was picked, or
		/// Guid.Empty when no such warning is shown; the next selection removes it.
		/// </summary>
		private Guid m_LastWarningMessageSelectedAccountGuid = Guid.Empty;

		private int m_GroupDownloadInterval;

		private IAccount m_SelectedInstalledAccount;

		private IAccount m_SelectedGroupDownloadEnabledAccount;

		private ObservableCollection<IAccount> m_InstalledAccounts;

		private ObservableCollection<IAccount> m_GroupDownloadEnabledAccounts;

		private EGroupDownloadSettings m_Settings;

		/// <summary>
		/// Holds the same objects that sit in m_Settings.Users, so editing an entry here also edits
		/// it in m_Settings, and the save code relies on that reference match.
		/// </summary>
		private Dictionary<GroupDownloadUserProfiles, EGroupDownloadUserSettings> m_UserProfileSettings;

		private ASLog s_log = ASLogManager.Instance.GetLogger(typeof(CorporateDataViewModel));

		/// <summary>
		/// Set by the PropertyChanged handler and read by SaveCommand's can-execute check.
		/// </summary>
		private bool hasAnythingChanged = false;

		/// <summary>
		/// Taken for the whole of LoadGroupDownloadSettings.
		/// </summary>
		private object m_LockObject = new object();

		public int GroupDownloadInterval
		{
			get
			{
				return m_GroupDownloadInterval;
			}
			set
			{
				m_GroupDownloadInterval = value;
				RaisePropertyChanged(() => GroupDownloadInterval);
			}
		}

		/// <summary>
		/// Button captions for the four move commands; the arrows point toward the list an account
		/// moves to.
		/// </summary>
		public string EnableGroupDownloadForSelectedAccountText
		{
			get
			{
				return ">";
			}
		}

		public string EnableGroupDownloadForAllAccountsText
		{
			get
			{
				return ">>";
			}
		}

		public string DisableGroupDownloadForSelectedAccountText
		{
			get
			{
				return "<";
			}
		}

		public string DisableGroupDownloadForAllAccountsText
		{
			get
			{
				return "<<";
			}
		}

		public IAccount SelectedInstalledAccount
		{
			get
			{
				return m_SelectedInstalledAccount;
			}
			set
			{
				// The earlier warning is removed first, so at most one selection warning is shown
				// at a time.
				CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageSelectedAccountGuid);
				m_LastWarningMessageSelectedAccountGuid = Guid.Empty;

				// A rejected account leaves the previous selection in place. PropertyChanged is
				// still raised so the bound list reads back the old value: picking "X MISSING
				// SHARED FOLDER" while "Y" is selected leaves "Y" selected and shows a warning.
				if (value != null && value.Name.Contains("MISSING SHARED FOLDER"))
				{
					m_LastWarningMessageSelectedAccountGuid = CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.WARNING, string.Format("Group Download: NOT possible to select account {0}!!", value.Name));
				}
				else
				{
					m_SelectedInstalledAccount = value;
				}
				RaisePropertyChanged(() => SelectedInstalledAccount);
			}
		}

		public ObservableCollection<IAccount> InstalledAccounts
		{
			get
			{
				return m_InstalledAccounts;
			}
			set
			{
				m_InstalledAccounts = value;
				RaisePropertyChanged(() => InstalledAccounts);
			}
		}

		public IAccount SelectedGroupDownloadEnabledAccount
		{
			get
			{
				return m_SelectedGroupDownloadEnabledAccount;
			}
			set
			{
				m_SelectedGroupDownloadEnabledAccount = value;
				RaisePropertyChanged(() => SelectedGroupDownloadEnabledAccount);
			}
		}

		public ObservableCollection<IAccount> GroupDownloadEnabledAccounts
		{
			get
			{
				return m_GroupDownloadEnabledAccounts;
			}
			set
			{
				m_GroupDownloadEnabledAccounts = value;
				RaisePropertyChanged(() => GroupDownloadEnabledAccounts);
			}
		}

		/// <summary>
		/// Fixed to All, so every profile lookup in this class uses the All entry.
		/// </summary>
		public GroupDownloadUserProfiles SelectedUserProfile => GroupDownloadUserProfiles.All;

		public RelayCommand SaveCommand { get; set; }

		public RelayCommand EnableGroupDownloadForSelectedAccountCommand { get; set; }

		public RelayCommand EnableGroupDownloadForAllAccountsCommand { get; set; }

		public RelayCommand DisableGroupDownloadForSelectedAccountCommand { get; set; }

		public RelayCommand DisableGroupDownloadForAllAccountsCommand { get; set; }

		/// <summary>
		/// Copies the items and orders them by Name into a new collection. Callers assign the
		/// result back to the property, which raises PropertyChanged so bindings pick up the new
		/// instance.
		/// </summary>
		private ObservableCollection<IAccount> SortingOfObservableCollection(ObservableCollection<IAccount> inputCollection)
		{
			List<IAccount> list = new List<IAccount>();
			foreach (IAccount item in inputCollection)
			{
				list.Add(item);
			}
			return new ObservableCollection<IAccount>(list.OrderBy((IAccount a) => a.Name));
		}

		public GroupDownloadViewModel()
		{
			m_UserProfileSettings = new Dictionary<GroupDownloadUserProfiles, EGroupDownloadUserSettings>();
			LoadGroupDownloadSettings();
			InitializeAccounts();
			// Save stays disabled until a property changes after construction.
			SaveCommand = new RelayCommand(SaveGroupDownloadSettings, () => hasAnythingChanged);
			EnableGroupDownloadForSelectedAccountCommand = new RelayCommand(EnableGroupDownloadForSelectedAccount, () => EnableGroupDownloadForSelectedAccountCanExecute);
			EnableGroupDownloadForAllAccountsCommand = new RelayCommand(EnableGroupDownloadForAllAccounts, () => EnableGroupDownloadForAllAccountsCanExecute);
			DisableGroupDownloadForSelectedAccountCommand = new RelayCommand(DisableGroupDownloadForSelectedAccount, () => DisableGroupDownloadForSelectedAccountCanExecute);
			DisableGroupDownloadForAllAccountsCommand = new RelayCommand(DisableGroupDownloadForAllAccounts, () => DisableGroupDownloadForAllAccountsCanExecute);

			// Attached after loading, so the property assignments made while loading do not count
			// as changes. Any later change, including a new selection, enables Save and re-checks
			// the move commands.
			PropertyChanged += delegate
			{
				hasAnythingChanged = true;
				SaveCommand.RaiseCanExecuteChanged();
				RaiseAllCanExecuteChanged();
			};
		}

		/// <summary>
		/// Does nothing unless the selection is still in the installed list. The account is added
		/// to the enabled list and that list is re-sorted, then it is removed from the installed
		/// list. If the account was already enabled, it is only removed from the installed list.
		/// </summary>
		private void EnableGroupDownloadForSelectedAccount()
		{
			if (SelectedInstalledAccount == null || InstalledAccounts == null || !InstalledAccounts.Contains(SelectedInstalledAccount))
			{
				return;
			}
			if (GroupDownloadEnabledAccounts == null)
			{
				GroupDownloadEnabledAccounts = new ObservableCollection<IAccount>();
			}
			if (!GroupDownloadEnabledAccounts.Contains(SelectedInstalledAccount))
			{
				GroupDownloadEnabledAccounts.Add(SelectedInstalledAccount);
				GroupDownloadEnabledAccounts = SortingOfObservableCollection(GroupDownloadEnabledAccounts);
			}
			InstalledAccounts.Remove(SelectedInstalledAccount);
		}

		private void EnableGroupDownloadForAllAccounts()
		{
			if (InstalledAccounts == null)
			{
				return;
			}
			if (GroupDownloadEnabledAccounts == null)
			{
				GroupDownloadEnabledAccounts = new ObservableCollection<IAccount>();
			}
			// Null accounts and accounts marked "MISSING SHARED FOLDER" are skipped and stay in
			// the installed list.
			foreach (IAccount installedAccount in InstalledAccounts)
			{
				if (installedAccount != null && !GroupDownloadEnabledAccounts.Contains(installedAccount) && !installedAccount.Name.Contains("MISSING SHARED FOLDER"))
				{
					GroupDownloadEnabledAccounts.Add(installedAccount);
				}
			}

			GroupDownloadEnabledAccounts = SortingOfObservableCollection(GroupDownloadEnabledAccounts);

			// Removal happens in a second loop over the enabled list, because InstalledAccounts
			// cannot be changed while the first loop enumerates it.
			foreach (IAccount groupDownloadEnabledAccount in GroupDownloadEnabledAccounts)
			{
				InstalledAccounts.Remove(groupDownloadEnabledAccount);
			}
		}

		private void DisableGroupDownloadForSelectedAccount()
		{
			if (SelectedGroupDownloadEnabledAccount == null || GroupDownloadEnabledAccounts == null || !GroupDownloadEnabledAccounts.Contains(SelectedGroupDownloadEnabledAccount))
			{
				return;
			}
			if (InstalledAccounts == null)
			{
				InstalledAccounts = new ObservableCollection<IAccount>();
			}
			if (!InstalledAccounts.Contains(SelectedGroupDownloadEnabledAccount))
			{
				InstalledAccounts.Add(SelectedGroupDownloadEnabledAccount);
				InstalledAccounts = SortingOfObservableCollection(InstalledAccounts);
			}
			GroupDownloadEnabledAccounts.Remove(SelectedGroupDownloadEnabledAccount);
		}

		private void DisableGroupDownloadForAllAccounts()
		{
			if (GroupDownloadEnabledAccounts == null)
			{
				return;
			}
			if (InstalledAccounts == null)
			{
				InstalledAccounts = new ObservableCollection<IAccount>();
			}
			// Enumerates the enabled list while adding to the installed one. The enabled list is
			// only cleared after the loop, once every account has been copied back.
			foreach (IAccount groupDownloadEnabledAccount in GroupDownloadEnabledAccounts)
			{
				if (!InstalledAccounts.Contains(groupDownloadEnabledAccount))
				{
					InstalledAccounts.Add(groupDownloadEnabledAccount);
				}
			}
			InstalledAccounts = SortingOfObservableCollection(InstalledAccounts);
			GroupDownloadEnabledAccounts.Clear();
		}

		/// <summary>
		/// Each command's can-execute depends on list contents and selections, so all four are
		/// re-checked after any property change.
		/// </summary>
		protected void RaiseAllCanExecuteChanged()
		{
			EnableGroupDownloadForSelectedAccountCommand.RaiseCanExecuteChanged();
			EnableGroupDownloadForAllAccountsCommand.RaiseCanExecuteChanged();
			DisableGroupDownloadForSelectedAccountCommand.RaiseCanExecuteChanged();
			DisableGroupDownloadForAllAccountsCommand.RaiseCanExecuteChanged();
		}

		protected bool EnableGroupDownloadForSelectedAccountCanExecute
		{
			get
			{
				// Only checks that a selection exists and the list is not empty. Whether the
				// selection is still in the list is checked again by
				// EnableGroupDownloadForSelectedAccount.
				if (InstalledAccounts == null || SelectedInstalledAccount == null || InstalledAccounts.Count == 0)
				{
					return false;
				}
				return true;
			}
		}

		protected bool EnableGroupDownloadForAllAccountsCanExecute
		{
			get
			{
				// An empty or null installed list disables the command.
				if (InstalledAccounts == null || InstalledAccounts.Count == 0)
				{
					return false;
				}
				return true;
			}
		}

		protected bool DisableGroupDownloadForSelectedAccountCanExecute
		{
			get
			{
				// Mirrors the enable check for the enabled list; membership is checked again in
				// DisableGroupDownloadForSelectedAccount.
				if (GroupDownloadEnabledAccounts == null || SelectedGroupDownloadEnabledAccount == null || GroupDownloadEnabledAccounts.Count == 0)
				{
					return false;
				}
				return true;
			}
		}

		protected bool DisableGroupDownloadForAllAccountsCanExecute
		{
			get
			{
				// An empty or null enabled list disables the command.
				if (GroupDownloadEnabledAccounts == null || GroupDownloadEnabledAccounts.Count == 0)
				{
					return false;
				}
				return true;
			}
		}

		/// <summary>
		/// Must run after LoadGroupDownloadSettings, because the enabled list is built from
		/// m_UserProfileSettings.
		/// </summary>
		private void InitializeAccounts()
		{
			InstalledAccounts = new ObservableCollection<IAccount>(GetInstalledAccounts().OrderBy((IAccount a) => a.Name));
			GroupDownloadEnabledAccounts = new ObservableCollection<IAccount>(GetGroupDownloadEnabledAccounts().OrderBy((IAccount a) => a.Name));
			RemoveGroupDownloadEnabledAccountsFromInstalledAccounts();
		}

		private void RemoveGroupDownloadEnabledAccountsFromInstalledAccounts()
		{
			// Modifies InstalledAccounts while enumerating the enabled list. Matching uses
			// Contains, which goes through IAccount equality.
			foreach (IAccount groupDownloadEnabledAccount in GroupDownloadEnabledAccounts)
			{
				if (InstalledAccounts.Contains(groupDownloadEnabledAccount))
				{
					InstalledAccounts.Remove(groupDownloadEnabledAccount);
				}
			}
		}

		private IEnumerable<IAccount> GetInstalledAccounts()
		{
			return EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts();
		}

		/// <summary>
		/// Returns an empty list when the dictionary, the All profile or its account list is
		/// missing. Only entries with a non-empty name and PerformDownload set are kept, and each
		/// name is resolved through GetAccountFromICAOName, matching the ICAO_ID values written at
		/// save.
		/// </summary>
		private List<IAccount> GetGroupDownloadEnabledAccounts()
		{
			List<IAccount> list = new List<IAccount>();
			if (m_UserProfileSettings == null)
			{
				return list;
			}
			if (!m_UserProfileSettings.ContainsKey(SelectedUserProfile))
			{
				return list;
			}
			if (m_UserProfileSettings[SelectedUserProfile].Accounts == null)
			{
				return list;
			}
			foreach (EGroupDownloadAccountSettings account in m_UserProfileSettings[SelectedUserProfile].Accounts)
			{
				if (!string.IsNullOrEmpty(account.Name) && account.PerformDownload)
				{
					list.Add(GetAccount(account.Name));
				}
			}
			return list;
		}

		private IAccount GetAccount(string accountName)
		{
			return EApplication.GenericInstance.ApplicationSettings.GetAccountFromICAOName(accountName);
		}

		private void LoadGroupDownloadSettings()
		{
			// Any load exception is swallowed, and m_Settings is then filled with defaults if it
			// is still null.
			lock (m_LockObject)
			{
				if (m_UserProfileSettings == null)
				{
					m_UserProfileSettings = new Dictionary<GroupDownloadUserProfiles, EGroupDownloadUserSettings>();
				}
				try
				{
					m_Settings = MGroupDownloadSettingsManager.Instance().LoadGroupDownloadSettings();
				}
				catch (Exception)
				{
				}
				if (m_Settings == null)
				{
					SetDefaultSettings();
				}
				// Account lists are filtered further down only when at least one user is present.
				if (m_Settings != null && m_Settings.Users != null && m_Settings.Users.Any())
				{
					// Users whose account list contains a "NONE" placeholder (case-insensitive)
					// have those placeholder entries removed: dummyAccounts holds only the
					// placeholders, so RemoveAll keeps the real accounts.
					IEnumerable<EGroupDownloadUserSettings> enumerable = from u in m_Settings.Users
						where u.Accounts.Any((EGroupDownloadAccountSettings a) => a.Name.ToUpperInvariant() == "NONE")
						select u;
					foreach (EGroupDownloadUserSettings item in enumerable)
					{
						List<EGroupDownloadAccountSettings> dummyAccounts = item.Accounts.Where((EGroupDownloadAccountSettings a) => a.Name.ToUpperInvariant() == "NONE").ToList();
						item.Accounts.RemoveAll((EGroupDownloadAccountSettings a) => dummyAccounts.Any((EGroupDownloadAccountSettings d) => a.Name == d.Name));
					}
				}
				// Maps the loaded user entries to profiles before the interval is copied out.
				SetUserSettings();
				// Runs before the constructor attaches its change handler, so loading the interval
				// does not enable Save.
				GroupDownloadInterval = m_Settings.TimerIntervalMinutes;
			}
		}

		private void SetUserSettings()
		{
			// The entry named "All" becomes the All profile, and the entry whose name equals the
			// Windows user name becomes CurrentUser. A profile with no matching entry gets no key.
			EGroupDownloadUserSettings eGroupDownloadUserSettings = m_Settings.Users.FirstOrDefault((EGroupDownloadUserSettings user) => user.Name == GroupDownloadUserProfiles.All.ToString());
			if (eGroupDownloadUserSettings != null)
			{
				if (!m_UserProfileSettings.ContainsKey(GroupDownloadUserProfiles.All))
				{
					m_UserProfileSettings.Add(GroupDownloadUserProfiles.All, eGroupDownloadUserSettings);
				}
				else
				{
					m_UserProfileSettings[GroupDownloadUserProfiles.All] = eGroupDownloadUserSettings;
				}
			}
			EGroupDownloadUserSettings eGroupDownloadUserSettings2 = m_Settings.Users.FirstOrDefault((EGroupDownloadUserSettings user) => user.Name == GetCurrentWindowsUserName());
			if (eGroupDownloadUserSettings2 != null)
			{
				if (!m_UserProfileSettings.ContainsKey(GroupDownloadUserProfiles.CurrentUser))
				{
					m_UserProfileSettings.Add(GroupDownloadUserProfiles.CurrentUser, eGroupDownloadUserSettings2);
				}
				else
				{
					m_UserProfileSettings[GroupDownloadUserProfiles.CurrentUser] = eGroupDownloadUserSettings2;
				}
			}
		}

		/// <summary>
		/// Defaults are a 10-minute interval, a 10-second timeout, the base URL from application
		/// settings, and one "All" user with no accounts, which SetUserSettings then maps to the
		/// All profile.
		/// </summary>
		private void SetDefaultSettings()
		{
			if (m_Settings == null)
			{
				m_Settings = new EGroupDownloadSettings();
			}
			m_Settings.TimerIntervalMinutes = 10;
			m_Settings.DownloadTimeoutSeconds = 10;
			m_Settings.BaseURL = PPS8SettingsManager.Properties.Settings.Default.GroupDownloadDefaultBaseURL;
			m_Settings.Users = new List<EGroupDownloadUserSettings>
			{
				new EGroupDownloadUserSettings
				{
					Name = SelectedUserProfile.ToString(),
					Accounts = new List<EGroupDownloadAccountSettings>()
				}
			};
		}

		private string GetCurrentWindowsUserName()
		{
			string name = WindowsIdentity.GetCurrent().Name;
			if (name.Contains("\\"))
			{
				return name.Split('\\')[1];
			}
			return name;
		}

		private void SaveGroupDownloadSettings()
		{
			// Writes the enabled list into the All profile first, so the Users list built below
			// already holds it.
			UpdateCurrentUserProfileSettings();
			// Zero values are replaced by the 10 default before saving. The saved interval
			// comes from GroupDownloadInterval, not from m_Settings, so that value is checked.
			if (m_Settings.DownloadTimeoutSeconds == 0)
			{
				m_Settings.DownloadTimeoutSeconds = 10;
			}
			// Setting the property raises PropertyChanged, so the change handler marks the screen
			// as changed again.
			if (GroupDownloadInterval == 0)
			{
				GroupDownloadInterval = 10;
			}

			// Users puts the profile dictionary's values first, then every other loaded user. For
			// example, loaded [All, U1, U2] with U2 as the Windows user saves as [All, U2, U1].
			// Except compares with the default equality comparer, which is why the shared
			// references matter.
			EGroupDownloadSettings settings = new EGroupDownloadSettings
			{
				BaseURL = m_Settings.BaseURL,
				DownloadTimeoutSeconds = m_Settings.DownloadTimeoutSeconds,
				TimerIntervalMinutes = GroupDownloadInterval,
				Users = m_UserProfileSettings.Values.Concat(m_Settings.Users.Except(m_UserProfileSettings.Values)).ToList()
			};

			// The info message is sent after the save call returns.
			MGroupDownloadSettingsManager.Instance().SaveGroupDownloadSettings(settings);
			CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.INFO, "Group Download " + PPS8SettingsManager.Properties.Settings.Default.SETTINGS_SAVED);
		}

		/// <summary>
		/// Replaces the All profile's account entries with one entry per enabled account, keyed by
		/// ICAO_ID, with PerformDownload set to true.
		/// </summary>
		private void UpdateCurrentUserProfileSettings()
		{
			if (m_UserProfileSettings == null)
			{
				m_UserProfileSettings = new Dictionary<GroupDownloadUserProfiles, EGroupDownloadUserSettings>();
			}
			// Creates an empty All entry when none was loaded. That entry is not in
			// m_Settings.Users, so at save it appears once, among the dictionary values.
			if (!m_UserProfileSettings.ContainsKey(SelectedUserProfile))
			{
				m_UserProfileSettings.Add(GroupDownloadUserProfiles.All, new EGroupDownloadUserSettings
				{
					Name = GroupDownloadUserProfiles.All.ToString(),
					Accounts = new List<EGroupDownloadAccountSettings>()
				});
			}
			EGroupDownloadUserSettings eGroupDownloadUserSettings = m_UserProfileSettings[SelectedUserProfile];
			// Clearing also changes the matching object in m_Settings.Users, since the two share
			// it.
			eGroupDownloadUserSettings.Accounts.Clear();
			foreach (IAccount groupDownloadEnabledAccount in m_GroupDownloadEnabledAccounts)
			{
				eGroupDownloadUserSettings.Accounts.Add(new EGroupDownloadAccountSettings
				{
					Name = groupDownloadEnabledAccount.ICAO_ID,
					PerformDownload = true
				});
			}
		}
	}
}
