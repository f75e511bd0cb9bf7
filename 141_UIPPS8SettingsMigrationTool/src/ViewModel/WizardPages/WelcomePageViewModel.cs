using PPS8SettingsMigrationTool;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
	/// <summary>
	/// This is a page in the MVVMWizardUtility library, pages must derive
	/// from WizardPageViewModelBase
	/// 
	/// It's the ViewModel part of the WizardPage
	/// </summary>
	public class WelcomePageViewModel : MVVMWizard.WizardPageViewModelBase
	{
		public WelcomePageViewModel(string header, string stepName, string pageDescription)
		{
			Header = header;
			StepName = stepName;
			PageDescription = pageDescription;
			ShowBack = false;
			// Set the content of the next button
			NextButtonContent = "_Next";
			CancelButtonContent = "_Cancel";
		}

		/// <summary>
		/// Picks up any error stored by the preparation check; Next is hidden when one exists.
		/// </summary>
		private void InitializeWelcomePageViewModel()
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
			InitializeWelcomePageViewModel();
		}
	}
}
