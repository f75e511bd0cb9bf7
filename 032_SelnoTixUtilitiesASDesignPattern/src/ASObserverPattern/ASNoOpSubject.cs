/*
 * Null-object ISubject: every method ignores its arguments and returns true. Callers can raise,
 * register and subscribe through it without any observer ever being called.
 */
using System;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public class ASNoOpSubject : ISubject
    {
        public ASNoOpSubject()
        {
        }

        public bool RaiseEvent(IEvent raisedEvent, EventArgs args = null)
        {
            return true;
        }

        public bool NotifyObservers(IEvent raisedEvent, EventArgs args)
        {
            return true;
        }

        public bool RegisterEvent(IEvent newEvent)
        {
            return true;
        }

        public bool UnregisterEvent(IEvent existingEvent)
        {
            return true;
        }

        public bool Subscribe(IObserver observer, IEvent whichEvent, bool allowSyncUpdate = false)
        {
            return true;
        }

        public bool Unsubscribe(IObserver observer, IEvent whichEvent)
        {
            return true;
        }
    }
}
