using MVVMWizard;

namespace UI.PPS8SettingsMigrationTool.ViewModel.Interfaces
{
	/// <summary>
	/// This interface is designed to exist on the parent page. This page must know which children it has, and 
	/// get those children to create themselves.
	/// For example:
	/// 
	/// AircraftSearch
	///     |
	///     ---> AircraftTypes
	///     |------> TurboProps
	///     |------> Jets
	///     |
	///     ---> AircraftRegistrations    // will only exist if the users number is between x -> y
	///     |------> Private AC
	///     |------> Fleet AC
	///     |
	///     ---> FlightPlans  // will only exist if the users number is between x -> y
	///     |------> Enroute
	///     |------> Domestic
	///     |------> ETC
	///     
	/// If a parent knows it's children, then it doesn't matter what children show up or don't show up, the page 
	/// doesn't have to know which will show up and which won't as that logic has moved to the page that generates the page.
	/// </summary>
	public interface IWizardPageCreator
	{
		/// <summary>
		/// Builds the page for this creator; a parent page that knows its children asks each of
		/// them to create itself, so the parent does not need to know which children will be shown.
		/// </summary>
		WizardPageViewModelBase CreateWizardPage();
	}
}
