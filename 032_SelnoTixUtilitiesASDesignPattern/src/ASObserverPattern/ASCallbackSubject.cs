/*
 * Lets plain ASyncUpdate delegates and Action<T> exception handlers take part in the ASSubject
 * observer machinery by wrapping each one in a small private IObserver adapter.
 * SubscribeWithCallBack and RegisterForExceptionNotification create the adapter and hand it to the
 * base class. Unsubscribe walks the inherited m_Observers lists to find adapters holding a given
 * delegate. Each adapter serves only one of the two IObserver channels and throws
 * NotSupportedException from the other.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Utilities.ASDesignPatterns.Exceptions;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    /// <summary>
    /// Subject class supporting lazy evaluation, and also supplies callback methods for easier use in case of simple update mechanisms.
    /// </summary>
    public class ASCallbackSubject : ASSubject, ICallbackSubject
    {
        /// <summary>
        /// Adapter whose only state is the callback; Unsubscribe recognises it by its exact type
        /// and by comparing Callback with the delegate it is given.
        /// </summary>
        private class EmulatedObserver : IObserver
        {
            public ASyncUpdate Callback { get { return m_callback; } set { m_callback = value; } }

            private ASyncUpdate m_callback;

            /// <summary>
            /// Constructors
            /// </summary>
            /// <param name="callback"></param>
            public EmulatedObserver(ASyncUpdate callback)
            {
                m_callback = callback;
            }

            /// <summary>
            /// Update. Just invoking callback with the event arguments.
            /// </summary>
            /// <param name="source">Source object for raised event</param>
            /// <param name="raisedEvent">Raised event</param>
            /// <param name="args">Event arguments, may be null.</param>
            /// <returns></returns>
            public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
            {
                // The source and the event are dropped, so only args (possibly null) reach the
                // callback, and the callback's bool result is returned to the subject as the
                // update result.
                return m_callback.Invoke(args);
            }

            public void OnExceptionoccurred(ASException ex)
            {
                throw new NotSupportedException("Callback observers do not handle exception notifications.");
            }
        }

        public void SubscribeWithCallBack(ASyncUpdate callback, IEvent whichEvent = null)
        {
            EmulatedObserver obs = new EmulatedObserver(callback);
            // Passes false for allowSyncUpdate, and builds a new adapter on every call.
            Subscribe(obs, whichEvent, false);
        }

        public void Unsubscribe(ASyncUpdate callback, IEvent whichEvent = null)
        {
            // With no event given, every observer list is scanned and matching adapters are
            // removed from each; delegates compare equal when they have the same target and method
            // list.
            if (whichEvent == null)
            {
                foreach (List<IObserver> list in m_Observers.Values)
                {
                    // Matches are gathered first because removing from a List while a foreach
                    // enumerates it throws InvalidOperationException.
                    List<IObserver> removeMe = new List<IObserver>();
                    foreach (IObserver obs in list)
                    {
                        if (obs.GetType() == typeof(EmulatedObserver) && (obs as EmulatedObserver).Callback == callback)
                        {
                            removeMe.Add(obs);
                        }
                    }
                    foreach (IObserver ob in removeMe)
                    {
                        list.Remove(ob);
                    }
                }
            }
            else
            {
                // With an event given, a name nobody has subscribed to throws
                // ApplicationException, while an unmatched callback under a known name simply
                // removes nothing.
                if (!m_Observers.ContainsKey(whichEvent.Name))
                {
                    throw new ApplicationException("No one subscribed for that event");
                }
                List<IObserver> removeMe = new List<IObserver>();
                foreach (IObserver obs in m_Observers[whichEvent.Name])
                {
                    if (obs.GetType() == typeof(EmulatedObserver) && (obs as EmulatedObserver).Callback == callback)
                    {
                        removeMe.Add(obs);
                    }
                }
                foreach (IObserver ob in removeMe)
                {
                    m_Observers[whichEvent.Name].Remove(ob);
                }
            }
        }

        // ############# Exception related ############
        public void RegisterForExceptionNotification<ExceptionType>(Action<ExceptionType> action) where ExceptionType : ASException
        {
            EmulatedExceptionObserver<ExceptionType> obs = new EmulatedExceptionObserver<ExceptionType>(action);
            base.RegisterForExceptionNotification<ExceptionType>(obs);
        }

        /// <summary>
        /// Adapter used by RegisterForExceptionNotification: it routes exception notifications to
        /// the stored Action and refuses event updates.
        /// </summary>
        private class EmulatedExceptionObserver<ExceptionType> : IObserver where ExceptionType : ASException
        {
            private Action<ExceptionType> action;

            public EmulatedExceptionObserver(Action<ExceptionType> action)
            {
                this.action = action;
            }

            public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
            {
                throw new NotSupportedException("Exception observers do not receive event updates.");
            }

            public void OnExceptionoccurred(ASException ex)
            {
                // This is a direct cast, so an exception that is not an ExceptionType raises
                // InvalidCastException before the action runs.
                ExceptionType exception = (ExceptionType)ex;
                action.Invoke(exception);
            }
        }
    }
}
