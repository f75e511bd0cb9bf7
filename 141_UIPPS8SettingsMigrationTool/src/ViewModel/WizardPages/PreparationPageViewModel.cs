/*
 * Decides whether the wizard UI is needed, and shows any stored error on a page with all buttons
 * hidden. ShouldShowUI first records the migration state for all accounts. It returns true on a
 * failure, when any account has master users, or when any account still has settings to migrate.
 * Failure details go into the static PPS8SettingsMigrationManager.ErrorMessage and ErrorString,
 * which Activate copies onto the page. GotoNextStep moves the wizard forward from this page.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using PPS8SettingsMigrationTool;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
	/// <summary>
	/// This is a page in the MVVMWizardUtility library, pages must derive
	/// from WizardPageViewModelBase
	/// 
	/// It's the ViewModel part of the WizardPage
	/// </summary>
	public class PreparationPageViewModel : MVVMWizard.WizardPageViewModelBase
	{
		public PreparationPageViewModel(string header, string stepName, string pageDescription)
		{
			Header = header;
			StepName = stepName;
			PageDescription = pageDescription;
			ShowNext = false;
			ShowBack = false;
			ShowCancel = false;
		}

		private void InitializePreparationPageViewModel()
		{
			ErrorMessage = PPS8SettingsMigrationManager.ErrorMessage;
			ErrorString = PPS8SettingsMigrationManager.ErrorString;
			if (!string.IsNullOrEmpty(ErrorMessage))
			{
				ShowNext = false;
			}
		}

		public string PageDescription
		{
			get;
			set;
		}

		public override void Activate()
		{
			InitializePreparationPageViewModel();

		}

		internal bool ShouldShowUI()
		{
			try
			{
				PPS8SettingsMigrationManager.Instance.SetSettingsMigrationStateForAllAccounts();
			}
			catch (Exception ex)
			{
				PPS8SettingsMigrationManager.ErrorMessage = "An error occurred setting the migration state for all accounts";
				PPS8SettingsMigrationManager.ErrorString = ex.ToString();
				ASLogManager.Instance.GetLogger(typeof(MainWindow)).CriticalError(
					PPS8SettingsMigrationManager.ErrorMessage + " - " + PPS8SettingsMigrationManager.ErrorString);

				// On failure the UI is requested, and the error stays in the static fields that
				// Activate reads.
				return true;
			}

			var accountsToMigrate = PPS8SettingsMigrationManager.Instance.GetAccountsToMigrate();
			if (accountsToMigrate.Any(a => PPS8SettingsMigrationManager.Instance.AreThereAnyMasterUsersForThisAccount(a)))
			{
				ASLogManager.Instance.GetLogger(typeof(MainWindow)).Info("There are MasterUsers on this machine!");
				return true;
			}
			var collection = new ObservableCollection<AccountToMigrateViewItem>(accountsToMigrate.Select(
				a => new AccountToMigrateViewItem(a, a.Settings, false)));

			// This is false only when every account reports all settings migrated. With no
			// accounts, All is true, so the method returns false. An account with an empty
			// settings list counts as not migrated and makes the method return true.
			bool notAllSettingsHaveBeenMigrated = !collection.All(a => a.HaveAllSettingsBeenMigrated);
			ASLogManager.Instance.GetLogger(typeof(MainWindow)).InfoFormat(
				"All settings migrated: {0}", notAllSettingsHaveBeenMigrated ? "NO" : "YES");
			return notAllSettingsHaveBeenMigrated;
		}

		internal void GotoNextStep()
		{
			NavigateForward();
		}
	}
}
