/*
 * Packs one observer notification (its subject, the raised event and that event's own arguments)
 * into a single EventArgs, so it can travel through a standard .NET event. All three values are
 * fixed at construction and exposed read-only.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;

namespace SelnoTix.Controller.FlightDataController
{
    public class FlightDataSpecEventArgs : EventArgs
    {
        private ISubject m_Source;
        private IEvent m_Event;
        private EventArgs m_Args;

        public FlightDataSpecEventArgs(ISubject source, IEvent newEvent, EventArgs args)
        {
            m_Source = source;
            m_Event = newEvent;
            m_Args = args;
        }

        public ISubject Source
        {
            get
            {
                return m_Source;
            }
        }

        public IEvent Event
        {
            get
            {
                return m_Event;
            }
        }


        public EventArgs Args
        {
            get
            {
                return m_Args;
            }
        }
    }
}
