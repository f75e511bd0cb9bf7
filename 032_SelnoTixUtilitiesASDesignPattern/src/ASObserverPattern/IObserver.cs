using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public interface IObserver
    {
        /// <summary>
        /// Updates the observer
        /// </summary>
        bool Update ( ISubject source , IEvent raisedEvent, EventArgs args = null);

        /// <summary>
        /// Notification function for received exceptions
        /// </summary>
        void OnExceptionoccurred ( ASException ex );
    }
}
