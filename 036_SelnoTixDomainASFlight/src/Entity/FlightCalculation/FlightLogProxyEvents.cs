/*
 * Observer-pattern pieces for a flight log proxy change: a plain subject, an event always named
 * "FlightLogChangedEvent", and arguments carrying the affected EFlightLogProxy.
 */
using System;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;

namespace SelnoTix.Domain.ASFlight.Entity.FlightCalculation
{
    public class FlightLogSubject : ASSubject
    {
        public FlightLogSubject():base()
        {}
    }


    public class FlightLogChangedEvent : ASEvent
    {
        public FlightLogChangedEvent()
            : base("FlightLogChangedEvent")
        {

        }
    }

    /// <summary>
    /// Holds the proxy it was constructed with.
    /// </summary>
    public class FlightLogChangedEventArgs : EventArgs
    {
        private EFlightLogProxy m_FlightLogProxy;

        public FlightLogChangedEventArgs(EFlightLogProxy flightLogProxy)
        {
            m_FlightLogProxy = flightLogProxy;
        }

        public EFlightLogProxy FlightLogProxy
        {
            get { return m_FlightLogProxy; }
        }
    }
}
