/*
 * Presents one setting of an account in the list. Its display name comes from the setting value,
 * and its warning and readiness come from the HasBeenMigrated flag. A null SettingToMigrate reads
 * as not migrated, with no warning.
 */
using System;
using PPS8SettingsMigrationTool;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
	public class SettingToMigrateViewItem
	{
		public EventHandler SelectedChanged;

		public SettingToMigrate SettingToMigrate
		{
			get;
		}

		public SettingToMigrateViewItem(SettingToMigrate settingToMigrate)
		{
			SettingToMigrate = settingToMigrate;
		}

		private bool _isSelected;

		public bool IsSelected
		{
			get => _isSelected;
			set
			{
				// SelectedChanged is raised on every assignment, even when the value does not
				// change.
				_isSelected = value;
				OnSelectedChanged();
			}
		}

		private void OnSelectedChanged()
		{
			SelectedChanged?.Invoke(this, null);
		}

		public string Name => SettingToMigrate?.Setting.ToString();

		public string Warnings
		{
			get
			{
				if (SettingToMigrate != null)
				{
					if (SettingToMigrate.HasBeenMigrated)
					{
						return "These settings have already been migrated";
					}
					else
					{
						return string.Empty;
					}
				}
				else
				{
					return string.Empty;
				}
			}
		}

		/// <summary>
		/// A setting is ready exactly when it is not yet migrated, which includes the null case.
		/// </summary>
		public bool IsReadyForMigration => !HasBeenMigrated;

		public bool HasBeenMigrated
		{
			get
			{
				if (SettingToMigrate != null)
				{
					return SettingToMigrate.HasBeenMigrated;
				}
				else
				{
					return false;
				}
			}
		}
	}
}
