/*
 * Chooses the flight data controller's next state, building each one with the same controller and
 * with this factory so that the new state can later request its own successor.
 */
using System;

namespace SelnoTix.Controller.FlightDataController
{
    public class DefaultFlightDataControllerStateFactory : IFlightControllerStateFacotry
    {
        private IFlightDataController m_controller;

        public DefaultFlightDataControllerStateFactory(IFlightDataController controller) 
        {
            m_controller = controller;
        }

        /// <summary>
        /// Cycles idle, then applying default values, then awaiting result, then back to idle,
        /// based on the type of the controller's current State. Because the checks use is, a null
        /// State matches none of them and reaches the exception.
        /// </summary>
        public FlightDataControllerState GetNextState()
        {
            if (m_controller.State is FlightDataControllerIdleState)
            {
                return new ApplyingDefaultValuesState(m_controller, this);
            }
            else if (m_controller.State is ApplyingDefaultValuesState)
            {
                return new AwaitingResultState(m_controller, this);
            }
            else if (m_controller.State is AwaitingResultState)
            {
                return new FlightDataControllerIdleState(m_controller, this);
            }
            throw new System.NotImplementedException("Can not identify next state for flight data controller!");

        }

        public FlightDataControllerState GetInitialFlightSpecChangedState()
        {
            return new ApplyingDefaultValuesState(m_controller, this);
        }

        public FlightDataControllerState GetIdleState()
        {
            return new FlightDataControllerIdleState(m_controller, this);
        }
    }
}
