/*
 * Rebuilds the account list each time the page is activated, with every account unselected. It
 * shares that collection through SettingsMigrationController.AccountsToMigrate with the later
 * pages, which filter it on IsSelected. Next is enabled only while at least one account is
 * selected, and this is rechecked on each item's SelectedChanged.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using PPS8SettingsMigrationTool;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
	/// <summary>
	/// This is a page in the MVVMWizardUtility library, pages must derive
	/// from WizardPageViewModelBase
	/// 
	/// It's the ViewModel part of the WizardPage
	/// </summary>
	public class SelectAccountsToMigratePageViewModel : MVVMWizard.WizardPageViewModelBase
	{
		public SelectAccountsToMigratePageViewModel(string header, string stepName, string pageDescription)
		{
			Header = header;
			StepName = stepName;
			PageDescription = pageDescription;
			// Set the content of the next button
			NextButtonContent = "_Next";
			BackButtonContent = "_Back";
			CancelButtonContent = "_Cancel";
			AllowNext = false;
			AllowCancel = true;
		}

		private void InitializeAccountsToMigrateCollection()
		{
			var accountsToMigrate = PPS8SettingsMigrationManager.Instance.GetAccountsToMigrate();
			var collection = new ObservableCollection<AccountToMigrateViewItem>(
				accountsToMigrate.Select(a => new AccountToMigrateViewItem(a, a.Settings, false)));

			foreach (AccountToMigrateViewItem viewItem in collection)
			{
				// Removing the handler before adding it keeps at most one handler from this page
				// on each item.
				viewItem.SelectedChanged -= ViewItemSelectedChanged;
				viewItem.SelectedChanged += ViewItemSelectedChanged;
			}
			SettingsMigrationController.AccountsToMigrate = collection;
			AccountsToMigrate = collection;

			// Items are created unselected, so this starts false after each activation.
			AllowNext = AccountsToMigrate.Any(a => a.IsSelected);
		}

		public string PageDescription
		{
			get;
		}

		public ObservableCollection<AccountToMigrateViewItem> AccountsToMigrate
		{
			get;
			private set;
		}

		private void ViewItemSelectedChanged(object sender, EventArgs e)
		{
			// Accounts whose validation failed never raise the event, because their selection is
			// refused.
			AllowNext = AccountsToMigrate.Any(s => s.IsSelected);
		}

		public override void Activate()
		{
			InitializeAccountsToMigrateCollection();
		}
	}
}
