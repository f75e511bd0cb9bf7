/*
 * Flight planning view models share change hooks for flight specification and log, plus guide
 * state.
 */
namespace SelnoTix.FlightPlanning.ViewModel
{
	/// <summary>
	/// Shared FlightPlanningViewModels interface
	/// </summary>
	public interface IFlightPlanningViewModel
	{
		void OnFlightSpecChanged();
		void OnFlightLogChanged();
        FlightPlanningGuideViewModelState State { get; set; }
    }
}
