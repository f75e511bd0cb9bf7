using System.Collections.Generic;
using MVVMWizard;

namespace UI.PPS8SettingsMigrationTool.ViewModel.Interfaces
{
	/// <summary>
	/// The factory creates wizards
	/// </summary>
	public interface IWizardFactory
	{
		/// <summary>
		/// Returns the pages in order and passes the window title back through the out parameter.
		/// </summary>
		IEnumerable<WizardPageViewModelBase> GeneratePages(out string title);
	}
}
