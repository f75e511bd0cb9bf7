/*
 * Base for the controller's states: each state holds the controller and the factory it uses to
 * obtain successors, and must react to flight specification and flight log changes.
 */
using System;

namespace SelnoTix.Controller.FlightDataController
{
    public abstract class FlightDataControllerState
    {
        protected IFlightControllerStateFacotry m_stateFactory;
        protected IFlightDataController m_controller;

        public abstract void HandleFlightSpecificationChanged(EventArgs args);


        public FlightDataControllerState(IFlightDataController controller, IFlightControllerStateFacotry factory)
        {
            m_controller = controller;
            m_stateFactory = factory;
        }

        public abstract void HandleFlightLogChanged();
    }
}
