using System.Collections.ObjectModel;
using System.Linq;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
	/// <summary>
	/// This is a page in the MVVMWizardUtility library, pages must derive
	/// from WizardPageViewModelBase
	/// 
	/// It's the ViewModel part of the WizardPage
	/// </summary>
	public class ConfirmationPageViewModel : MVVMWizard.WizardPageViewModelBase
	{
		public ConfirmationPageViewModel(string header, string stepName, string pageDescription)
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

		/// <summary>
		/// Filled on every activation, so it reflects the current selection made on the account
		/// selection page.
		/// </summary>
		private void InitializeAccountsToMigrateCollection()
		{
			// Reads the shared collection that the account selection page stores in
			// SettingsMigrationController, so this page must be activated after that page.
			AccountsToMigrate = new ObservableCollection<AccountToMigrateViewItem>(
				SettingsMigrationController.AccountsToMigrate.Where(a => a.IsSelected));
			// Next stays disabled until this runs; it is enabled even when the filtered list is
			// empty.
			AllowNext = true;
		}

		public ObservableCollection<AccountToMigrateViewItem> AccountsToMigrate
		{
			get;
			set;
		}

		public string PageDescription
		{
			get;
		}

		public override void Activate()
		{
			InitializeAccountsToMigrateCollection();
		}
	}
}
