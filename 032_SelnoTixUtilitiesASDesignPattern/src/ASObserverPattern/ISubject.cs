/*
 * Contract for a subject that registers named events, subscribes and unsubscribes observers to
 * them, and raises or notifies them. ASSubject implements it.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public interface ISubject
    {
        bool RaiseEvent ( IEvent raisedEvent , EventArgs args = null);
        bool NotifyObservers (IEvent raisedEvent, EventArgs args);

        bool RegisterEvent ( IEvent newEvent );
        bool UnregisterEvent ( IEvent existingEvent );

        bool Subscribe ( IObserver observer , IEvent whichEvent , bool allowSyncUpdate = false);
        bool Unsubscribe ( IObserver observer , IEvent whichEvent );
    }
}
