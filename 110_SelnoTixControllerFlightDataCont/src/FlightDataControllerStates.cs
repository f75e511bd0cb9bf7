using System;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// Nothing is pending: a changed flight specification starts the cycle again at
    /// ApplyingDefaultValues; a new flight log is only announced.
    /// </summary>
    public class FlightDataControllerIdleState : FlightDataControllerState
    {
        public FlightDataControllerIdleState(IFlightDataController controller, IFlightControllerStateFacotry factory) : base(controller, factory)
        {
        }

        public override void HandleFlightSpecificationChanged(EventArgs args)
        {
            m_controller.State = m_stateFactory.GetInitialFlightSpecChangedState();
            m_controller.State.HandleFlightSpecificationChanged(args);
        }

        public override void HandleFlightLogChanged()
        {
            if ((m_controller as CFlightDataController)?.FlightLog != null)
            {
                m_controller.RaiseFlightLogChangedEvent();
            }
        }
    }

    /// <summary>
    /// Fills the defaults of the changed flight specification, then asks for the calculation and
    /// waits for its result. Changes made while the defaults are applied are not handled again.
    /// </summary>
    public class ApplyingDefaultValuesState : FlightDataControllerState
    {
        private bool m_Applying;

        public ApplyingDefaultValuesState(IFlightDataController controller, IFlightControllerStateFacotry factory) : base(controller, factory)
        {
        }

        public override void HandleFlightSpecificationChanged(EventArgs args)
        {
            if (m_Applying)
            {
                return;
            }
            m_Applying = true;
            try
            {
                m_controller.ApplyDefaultValues();
            }
            finally
            {
                m_Applying = false;
            }
            m_controller.RaiseFlightSpecChangedEvent();
            m_controller.State = m_stateFactory.GetNextState();
            m_controller.PerformCalculation();
        }

        public override void HandleFlightLogChanged()
        {
        }
    }

    /// <summary>
    /// A calculation is under way: its flight log ends the cycle in the idle state; a new change of
    /// the flight specification starts the cycle again.
    /// </summary>
    public class AwaitingResultState : FlightDataControllerState
    {
        public AwaitingResultState(IFlightDataController controller, IFlightControllerStateFacotry factory) : base(controller, factory)
        {
        }

        public override void HandleFlightSpecificationChanged(EventArgs args)
        {
            m_controller.State = m_stateFactory.GetInitialFlightSpecChangedState();
            m_controller.State.HandleFlightSpecificationChanged(args);
        }

        public override void HandleFlightLogChanged()
        {
            m_controller.State = m_stateFactory.GetNextState();
            m_controller.State.HandleFlightLogChanged();
        }
    }
}
