/*
 * Base for state objects of a flight-planning view model. Each subclass decides how guide-item
 * selection and flight-specification or flight-log update requests are handled for the view model
 * passed in.
 */
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;

namespace SelnoTix.FlightPlanning.ViewModel
{
	public abstract class FlightPlanningGuideViewModelState
	{
		protected IFlightPlanningViewModel viewModel;

		public FlightPlanningGuideViewModelState(SelnoTix.FlightPlanning.ViewModel.IFlightPlanningViewModel model)
		{
			this.viewModel = model;
		}

		public abstract void HanldeSelectGuideItemChanged(GuideItemTypes selectedGuideType);
		public abstract void RequestFlightSpecChangedUpdate();
		public abstract void RequestFlightLogChangedUpdate();
	}
}
