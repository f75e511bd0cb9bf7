using SelnoTix.FlightPlanningViewBaseClasses.Enums;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// State of a flight planning guide view model that will always be active. 
    /// This state will never transition to another state.
    /// </summary>
    public class AlwaysActiveViewModelState : FlightPlanningGuideViewModelState
    {
        public AlwaysActiveViewModelState(IFlightPlanningViewModel viewModel) : base(viewModel)
        {
        }

        /// <summary>
        /// Active state will never transition therefore this method does nothing.
        /// </summary>
        /// <param name="selectedGuideType">
        ///     The type which is now selected within the Flight Planning Guide
        /// </param>
        public override void HanldeSelectGuideItemChanged(GuideItemTypes selectedGuideType)
        {
        }

        /// <summary>
        /// Forwards updates whatever guide item is selected, because this state is never replaced.
        /// </summary>
        public override void RequestFlightSpecChangedUpdate()
        {
            viewModel.OnFlightSpecChanged();
        }

        public override void RequestFlightLogChangedUpdate()
        {
            viewModel.OnFlightLogChanged();
        }
    }
}
