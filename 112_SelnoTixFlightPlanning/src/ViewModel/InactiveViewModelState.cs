using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.ViewModels;
using Meziantou.Framework.WPF.Collections;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// An virtual state that still subscribes to global events, but is not marked to be active in the guidecontroller.
    /// </summary>
    public class InactiveViewModelState : FlightPlanningGuideViewModelState
    {
        private GuideItemTypes type;
        /// <summary>
        /// Set while inactive so that changes arriving in this state are replayed once on
        /// activation instead of being dropped.
        /// </summary>
        private bool refreshFlightSpecOnActiveSwitch = false;
        private bool refreshFlightLogOnActiveSwitch = false;

        /// <summary>
        /// Passes the construction of this guidestate to a guidestate builder.
        /// </summary>
        /// <param name="viewModel">The viewmodel that has this guide</param>
        /// <param name="type">The <see cref="GuideItemTypes"/> that defines that guideline </param>
        public InactiveViewModelState(IFlightPlanningViewModel viewModel, GuideItemTypes type) : base(viewModel)
        {
            this.type = type;
        }

        /// <summary>
        /// Active the viewmodel if the guiditemtype is the one selected.
        /// </summary>
        /// <param name="selectedGuideType">The selected guidetype.</param>
        public override void HanldeSelectGuideItemChanged(GuideItemTypes selectedGuideType)
        {
            // Selections of any other guide type are ignored, so the state stays inactive and
            // keeps collecting flags.
            if (selectedGuideType == type)
            {
                // Flight log refresh runs before the flight spec refresh, and both run before the
                // state switch, so they go through this state's handling.
                if (refreshFlightLogOnActiveSwitch)
                    viewModel.OnFlightLogChanged();
                if (refreshFlightSpecOnActiveSwitch)
                    viewModel.OnFlightSpecChanged();
                // Replacing the state discards this instance along with its pending flags, so they
                // never carry over.
                viewModel.State = new ActiveViewModelState(viewModel, type);
            }
        }

        public override void RequestFlightSpecChangedUpdate()
        {
            // Only records the request; the update runs when this state's guide type is selected.
            refreshFlightSpecOnActiveSwitch = true;
        }

        public override void RequestFlightLogChangedUpdate()
        {
            refreshFlightLogOnActiveSwitch = true;
        }
    }
}
