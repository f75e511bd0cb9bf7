/*
 * Wraps one account and its settings for the account list, turning validation results, per-setting
 * migration flags and registered master users into warning text, readiness flags and a selectable
 * state. A failed validation overrides the rest: it becomes the warning, makes the account not
 * ready and blocks selection. The constructor builds one SettingToMigrateViewItem per supplied
 * setting.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using PPS8SettingsMigrationTool;
using PPS8SettingsMigrationTool.ExtensionMethods;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
	public class AccountToMigrateViewItem
	{
		private const string SETTING_NOT_MIGRATED = "for this account have not been migrated yet";

		public EventHandler SelectedChanged;

		public ObservableCollection<SettingToMigrateViewItem> SettingsToMigrate
		{
			get;
		}

		public AccountToMigrate Account
		{
			get;
		}

		public string Warnings
		{
			get
			{

				// A failed validation shows its Message, or its Error when Message is null or
				// empty.
				if (Account.ValidationResult != null && !Account.ValidationResult.IsSuccess)
				{
					return string.IsNullOrEmpty(Account.ValidationResult.Message)
						? Account.ValidationResult.Error
						: Account.ValidationResult.Message;
				}

				return CreateWarningMessage;
			}
		}

		/// <summary>
		/// Produces one line per unmigrated setting, joined by newlines. With setting A migrated
		/// and B and C not, on an account with master users, it returns "MasterUser - B for this
		/// account have not been migrated yet\nMasterUser - C ...". No settings at all gives a
		/// single "ALL ..." line, and all settings migrated gives the empty string.
		/// </summary>
		private string CreateWarningMessage
		{
			get
			{
				string msg = string.Empty;
				if (SettingsToMigrate == null || !SettingsToMigrate.Any())
				{
					msg = $"ALL {SETTING_NOT_MIGRATED}";
				}
				else
				{
					foreach (var s in SettingsToMigrate)
					{
						if (s.HasBeenMigrated == false)
						{
							string warningMessage = $"{s.Name} {SETTING_NOT_MIGRATED}";
							if (Account.HasAnyRegisteredMasterUsers())
							{
								warningMessage = $"MasterUser - {warningMessage}";
							}
							
							if (warningMessage.Length > 0)
							{
								if (msg.Length > 0)
								{
									msg = $"{msg}\n{warningMessage}";
								}
								else
								{
									msg = warningMessage;
								}
							}
						}
					}
				}

				return msg;
			}
		}

		public bool IsAccountReadyForMigration
		{
			get
			{
				if (Account.ValidationResult != null && !Account.ValidationResult.IsSuccess)
				{
					return false;
				}

				// Registered master users make the account not ready even when validation passed.
				return !Account.HasAnyRegisteredMasterUsers();
			}
		}

		public bool HaveAnySettingsBeenMigrated
		{
			get
			{
				if (SettingsToMigrate == null || !SettingsToMigrate.Any())
				{
					return false;
				}

				return SettingsToMigrate.Any(s => s.HasBeenMigrated == true);
			}
		}

		public bool HaveAllSettingsBeenMigrated
		{
			get
			{
				// An empty settings list counts as not fully migrated.
				if (SettingsToMigrate == null || !SettingsToMigrate.Any())
				{
					return false;
				}

				return SettingsToMigrate.All(s => s.HasBeenMigrated == true);
			}
		}

		public AccountToMigrateViewItem(AccountToMigrate account,
			IEnumerable<SettingToMigrate> settingsToMigrate, bool isSelected = false)
		{
			Account = account;
			SettingsToMigrate = new ObservableCollection<SettingToMigrateViewItem>(
				GetViewItems(settingsToMigrate));
			IsSelected = isSelected;
		}

		private IEnumerable<SettingToMigrateViewItem> GetViewItems(IEnumerable<SettingToMigrate> settingsToMigrate)
		{
			var viewItems = new List<SettingToMigrateViewItem>();
			foreach (var setting in settingsToMigrate)
			{
				// Each view item gets a new SettingToMigrate built from the source's Setting and
				// HasBeenMigrated values.
				viewItems.Add(new SettingToMigrateViewItem(new SettingToMigrate()
					{ Setting = setting.Setting, HasBeenMigrated = setting.HasBeenMigrated }));
			}

			return viewItems;
		}

		private bool _isSelected;

		public bool IsSelected
		{
			get => _isSelected;
			set
			{
				// Selection is refused here: the flag is forced to false and SelectedChanged is
				// not raised, so listeners see no change.
				if (Account.ValidationResult != null && !Account.ValidationResult.IsSuccess)
				{
					// can't select AccountToMigrateViewItem 
					_isSelected = false;
				}
				else
				{
					_isSelected = value;
					OnSelectedChanged();
				}
			}

		}

		private void OnSelectedChanged()
		{
			SelectedChanged?.Invoke(this, null);
		}

		public string AccountIdentifierAndName => Account?.NameAndIcaoIdentifier();
	}
}
