using SelnoTix.FlightPlanningViewBaseClasses.Enums;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Active implementation of type state for flight planning guide view model
    /// </summary>
    public class ActiveViewModelState : FlightPlanningGuideViewModelState
    {
        /// <summary>
        /// Type that is active for this state. This state will be active if the selected guide type equals this type.
        /// </summary>
        private readonly GuideItemTypes type;

        /// <summary>
        /// The given type is the guide type this state stays active for.
        /// </summary>
        public ActiveViewModelState(IFlightPlanningViewModel viewModel, GuideItemTypes type) : base(viewModel)
        {
            this.type = type;
        }

        /// <summary>
        /// React when active state receives notification that the selected guide type had changed.
        /// If another type than this state's type was selected, transition to an inactive state.
        /// </summary>
        /// <param name="selectedGuideType">
        ///     The type which is now selected within the Flight Planning Guide
        /// </param>
        public override void HanldeSelectGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            // Reselecting the same type keeps this state. Any other type replaces the view model's
            // State with an inactive state that holds the same type.
            if (selectedGuideType != this.type)
            {
                // Transition to the inactive state
                viewModel.State = new InactiveViewModelState(viewModel, type);
            }
        }

        /// <summary>
        /// While active, updates are forwarded to the view model immediately.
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
