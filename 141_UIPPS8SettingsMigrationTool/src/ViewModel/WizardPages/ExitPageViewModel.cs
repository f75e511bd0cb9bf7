/*
 * Runs the migration when this page is activated, for every account marked selected in the shared
 * SettingsMigrationController.AccountsToMigrate collection. Results come back grouped by account.
 * If any entry failed, the page gets a short user-facing ErrorMessage and an ErrorString that
 * lists each failing account with its error texts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using PPS8SettingsMigrationTool;
using PPS8SettingsMigrationTool.ExtensionMethods;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
	/// <summary>
	/// This is a page in the MVVMWizardUtility library, pages must derive
	/// from WizardPageViewModelBase
	/// 
	/// It's the ViewModel part of the WizardPage
	/// </summary>
	public class ExitPageViewModel : MVVMWizard.WizardPageViewModelBase
	{
		public ExitPageViewModel(string header, string stepName, string pageDescription)
		{
			Header = header;
			StepName = stepName;
			PageDescription = pageDescription;
			AllowCancel = false;
			BackButtonContent = "_Back";
			FinishButtonContent = "_Finish";
		}

		public string PageDescription
		{
			get;
		}

		/// <summary>
		/// Each activation runs the migration again for the currently selected accounts.
		/// </summary>
		public override void Activate()
		{
			PerformMigration();
		}

		private void PerformMigration()
		{

			var accountsToMigrate = GetAccountsToMigrate();
			var results = PPS8SettingsMigrationManager.Instance.MigrateSettingsForAccounts(
				accountsToMigrate.Select(s => s.Account));
			// Each key is an account and each value is a list of AccountMigrationResult entries.
			// One failed entry anywhere is enough to report an error.
			bool hasError = results.Any(r => r.Value.Any(v => v.IsSuccess == false));
			if (hasError)
			{
				ErrorMessage = $"An error occurred during migration of PPS8 settings." +
				               $"{Environment.NewLine}Please exit the migration tool and try again." +
				               $"{Environment.NewLine}If the problem persists, please contact support.";
				StringBuilder sb = new StringBuilder();
				sb.AppendLine("Error(s) performing Migration of PPS8 settings");

				foreach (var accountListKvp in results)
				{
					// Accounts with no failed entries are left out of the ErrorString.
					List<AccountMigrationResult> errorList = accountListKvp.Value.Where(r => r.IsSuccess == false).ToList();
					if (errorList.Any())
					{
						sb.AppendLine($"Account: {accountListKvp.Key.NameAndIcaoIdentifier()}");
						foreach (var error in errorList)
						{
							sb.AppendLine(error.Error);
						}
					}
				}
				ErrorString = sb.ToString();
			}
		}

		private IEnumerable<AccountToMigrateViewItem> GetAccountsToMigrate()
		{
			var accountsToMigrate = SettingsMigrationController.AccountsToMigrate.Where(a => a.IsSelected).ToList();
			return accountsToMigrate;
		}
	}
}
