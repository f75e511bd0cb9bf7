/*
 * Implements the subject side of an observer pattern. Named events are registered in m_Events, and
 * observers subscribe either to one event or to every registered one. RaiseEvent checks that an
 * event is registered, then NotifyObservers delivers it to a snapshot of that event's observers.
 * Delivery runs on the calling thread, except for observers wrapped in AsyncObserverDecorater,
 * which NotifyObserver runs on background tasks. A separate channel maps exception types to
 * observers: RegisterForExceptionNotification fills it and SendExceptionNotification fires it.
 * Observer lists are guarded by m_ObserversLock and exception lists by m_ExceptionLock, while
 * RegisterEvent and UnregisterEvent change m_Events without taking a lock.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.Exceptions;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    public class ASSubject : ISubject
    {
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(ASSubject));
        /// <summary>
        /// Guards every read and write of m_ExceptionObservers.
        /// </summary>
        private readonly object m_ExceptionLock = new object();
        /// <summary>
        /// Guards m_Observers in Subscribe, Unsubscribe, the snapshot in NotifyObservers and
        /// NumberOfObservers.
        /// </summary>
        private readonly object m_ObserversLock = new object();

        private IObserver m_LastNotifiedObserver;
        /// <summary>
        /// Set while a NotifyObservers delivery runs and cleared in its finally block. Together
        /// with m_ThreadWhichIsNoifying it lets a nested call on the same thread be recognised.
        /// </summary>
        private bool m_IsNotifying;
        /// <summary>
        /// When true, NotifyObservers returns false without contacting any observer; it is set
        /// through StopNotify.
        /// </summary>
        private bool m_StopNotify;
        private Thread m_ThreadWhichIsNoifying;
        /// <summary>
        /// Observers per exception type, matched against the exact generic type argument passed to
        /// SendExceptionNotification.
        /// </summary>
        protected Dictionary<Type, List<IObserver>> m_ExceptionObservers;
        /// <summary>
        /// Registered events keyed by Name, so two events with the same name cannot both be
        /// registered.
        /// </summary>
        protected Dictionary<string, IEvent> m_Events;
        /// <summary>
        /// Observers per event name. A list can hold the same observer more than once if it
        /// subscribes to all events repeatedly.
        /// </summary>
        protected Dictionary<string, List<IObserver>> m_Observers;

        /// <summary>
        /// Protected, so only derived classes create subjects; all three tables start empty.
        /// </summary>
        protected ASSubject()
        {
            m_Events = new Dictionary<string, IEvent>();
            m_Observers = new Dictionary<string, List<IObserver>>();
            m_ExceptionObservers = new Dictionary<Type, List<IObserver>>();
        }

        /// <summary>
        /// Raises a specified event and notifies all observers who subscribed to this event
        /// </summary>
        /// <param name="raisedEvent">Specified event</param>
        /// <param name="args">Arguments for event</param>
        /// <returns>Returns true if the event was raised properly to all Observers.</returns>
        public virtual bool RaiseEvent ( IEvent raisedEvent ,
                                        EventArgs args = null )
        {
            if (raisedEvent == null)
            {
                throw new ASObserverException(new ArgumentNullException());
            }

            // Only events added through RegisterEvent may be raised. NotifyObservers itself checks
            // only that an observer list exists, not that the event is registered.
            if (!m_Events.ContainsKey(raisedEvent.Name))
            {
                throw new ASObserverException("Given event is not registered");
            }

            // Returns false when notification is stopped, when nobody has subscribed, or when any
            // synchronous observer returned false or threw.
            return NotifyObservers(raisedEvent, args);
        }

        /// <summary>
        /// Notifies all observers about the raised event
        /// </summary>
        public virtual bool NotifyObservers ( IEvent raisedEvent , EventArgs args = null)
        {
            ASLogManager.Instance.DebugTrace("PPS-2704" , raisedEvent.Name);
            if (m_StopNotify)
            {
                return false;
            }

            // Warns, with the current stack trace, when the thread already delivering this
            // subject's notifications calls in again, for example an observer raising an event
            // from its Update. The nested delivery still proceeds.
            if (m_IsNotifying && m_ThreadWhichIsNoifying.Equals(Thread.CurrentThread) && m_LastNotifiedObserver != null)
            {
                var msg =
                    string.Format(
                        StringRessources.ERR_RE_ENTRY_DURING_NOTIFICATION,
                        raisedEvent.Name, m_LastNotifiedObserver.GetType());
                ASLogManager.Instance.GetLogger(typeof(ASSubject)).Warning(msg);
                string stackTrace = Environment.StackTrace;
                ASLogManager.Instance.GetLogger(typeof(ASSubject)).Warning("Stack trace was: " + stackTrace);
            }

            List<IObserver> List = null;
            // Copies the subscriber list under the lock and releases the lock before any observer
            // runs. Observers can therefore subscribe or unsubscribe inside their callbacks
            // without breaking the enumeration below.
            lock (m_ObserversLock)
            {
                if (m_Observers.ContainsKey(raisedEvent.Name))
                {
                    List = new List<IObserver>();

                    foreach (IObserver currObserver in m_Observers[raisedEvent.Name])
                    {
                        List.Add(currObserver);
                    }
                }
                else
                {
                    // An event name with no observer list yields false, which covers every event
                    // nobody has subscribed to yet.
                    return false;
                }
            }

            if (List == null)
            {
                s_Log.CriticalError("Error while trying to create observer list");
                return false;
            }

            m_IsNotifying = true;
            m_ThreadWhichIsNoifying = Thread.CurrentThread;

            int iRetryCount = 0;
            // All attempts share this set, so a restart skips observers already notified. It also
            // means an observer listed twice is called once: list [A, A, B] calls A, then B. If
            // A's first call throws, it is not added, so the second entry tries it again.
            var performedObservers = new HashSet<IObserver>();
            try
            {
                // The count is compared before it is incremented, so the body runs with 0, 1 and
                // 2, giving three attempts. Exceptions from observers are caught per observer and
                // do not cause a retry; only an exception escaping the foreach does. After three
                // such failures, control reaches the return after the loop.
                while (iRetryCount++ < 3)
                {
                    try
                    {
                        if (raisedEvent == null)
                        {
                            throw new ASObserverException(new ArgumentNullException("raisedEvent"));
                        }
                        bool retVal = true;
                        foreach (var observer in List)
                        {
                            try
                            {
                                if (performedObservers.Contains(observer))
                                    continue;

                                // NotifyObserver is evaluated first, so an earlier false never
                                // short-circuits the call. retVal stays true only if every
                                // observer returned true.
                                retVal = NotifyObserver(observer, raisedEvent, args) && retVal;
                                performedObservers.Add(observer);
                            }
                            catch (Exception ex)
                            {
                                // A throwing observer makes the result false and is logged, and
                                // delivery continues with the next observer.
                                retVal = false;
                                var msg = string.Format(
                                    StringRessources.ERR_DURING_NOTIFICATION,
                                    raisedEvent.Name, observer.GetType());
                                s_Log.Warning(msg, ex);
                            }
                        }

                        return retVal;
                    }
                    catch (Exception e)
                    {
                        // Logged, then the enclosing while loop starts another attempt.
                        s_Log.CriticalError("Error during for-each in observrs", e);
                    }
                }
            }
            catch (Exception e)
            {
                // Any exception escaping the retry loop reaches the caller wrapped in
                // ASObserverException.
                throw new ASObserverException(
                    string.Format("Something wen't terribly wrong i ASSubject",
                                  new object[] {}),
                    e);
            }
            finally
            {
                // Runs on every exit path, including the return inside the loop.
                m_IsNotifying = false;
            }

            return true;
        }

        /// <summary>
        /// Registers an event into the Events structure
        /// </summary>
        /// <returns>Returns true if the event was registered properly.</returns>
        public bool RegisterEvent ( IEvent newEvent )
        {
            if (newEvent == null)
            {
                throw new ASObserverException(new ArgumentNullException());
            }

            // Names must be unique: a second event with an existing name throws even if it is a
            // different object.
            if (m_Events.ContainsKey(newEvent.Name))
            {
                throw new ASObserverException("Event is already registered");
            }
            
            m_Events.Add(newEvent.Name, newEvent);
            return true;
        }
        
        /// <summary>
        /// Unregisters an event
        /// </summary>
        public bool UnregisterEvent ( IEvent existingEvent )
        {
            if (existingEvent == null)
            {
                throw new ASObserverException(new ArgumentNullException());
            }

            if (!m_Events.ContainsKey(existingEvent.Name))
            {
                ThrowEventNotRegistered(existingEvent);
            }

            // Only the event entry is removed. Any observer list under that name stays in
            // m_Observers, so NotifyObservers can still reach it, and registering the name again
            // reconnects those observers.
            m_Events.Remove(existingEvent.Name);
            return true;
        }

        /// <summary>
        /// Always throws, so callers treat a call to it as leaving the method.
        /// </summary>
        static void ThrowEventNotRegistered ( IEvent existingEvent )
        {
            throw new ASObserverException(
                string.Format(StringRessources.ERR_EVENT_NOT_REGISTERED,
                              existingEvent.Name));
        }

        /// <summary>
        /// NotifyObservers reads this only at the start of a delivery, so changing it does not
        /// interrupt a delivery already in progress.
        /// </summary>
        public virtual bool StopNotify
        {
            get
            {
                return m_StopNotify;
            }
            set
            {
                m_StopNotify = value;
            }
        }

        /// <summary>
        /// Subscribes an observer
        /// </summary>
        public virtual bool Subscribe ( IObserver observer ,
                                         IEvent whichEvent = null ,
                                         bool allowSyncUpdate = false)
        {
            if (observer == null)
            {
                throw new ASObserverException(new ArgumentNullException());
            }

            lock (m_ObserversLock)
            {
                // For a specific event, the event must be registered and the observer must not
                // already be on that event's list; otherwise it throws.
                if (whichEvent != null)
                {
                    if (!m_Events.ContainsKey(whichEvent.Name))
                    {
                        ThrowEventNotRegistered(whichEvent);
                    }

                    if (!m_Observers.ContainsKey(whichEvent.Name))
                    {
                        m_Observers.Add(whichEvent.Name, new List<IObserver>());
                    }

                    if (m_Observers[whichEvent.Name].Contains(observer))
                    {
                        throw new ASObserverException(
                            string.Format(
                                StringRessources.ERR_ALREADY_REGISTERED,
                                whichEvent.Name));
                    }

                    m_Observers[whichEvent.Name].Add(observer);
                }
                else // Bind observer to all events
                {
                    // A null event binds the observer to every event registered at this moment,
                    // creating a list where none exists or replacing a null one. Events registered
                    // later are not covered. This path has no duplicate check, so subscribing
                    // twice puts the observer twice on each list.
                    foreach (KeyValuePair<string, IEvent> currKVP in m_Events)
                    {
                        if (currKVP.Value != null)
                        {
                            if (!m_Observers.ContainsKey(currKVP.Key))
                            {
                                var currObserver =
                                    new List<IObserver> {observer};
                                m_Observers.Add(currKVP.Key,
                                                 currObserver);
                            }
                            else if (m_Observers[currKVP.Key] == null)
                            {
                                var currObserver =
                                    new List<IObserver> {observer};
                                m_Observers[currKVP.Key] = currObserver;
                            }
                            else
                            {
                                m_Observers[currKVP.Key].Add(observer);
                            }
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Unsubscribes an observer from the specified event, or from all events
        /// </summary>
        public virtual bool Unsubscribe ( IObserver observer ,
                                           IEvent whichEvent = null )
        {
            if (observer == null)
            {
                throw new ASObserverException(new ArgumentNullException());
            }

            lock (m_ObserversLock)
            {
                if (whichEvent != null)
                {
                    // A named event must be registered and must already have an observer list, or
                    // this throws. An observer that is simply absent from an existing list is not
                    // an error.
                    if (!m_Events.ContainsKey(whichEvent.Name))
                    {
                        throw new ASObserverException(
                            string.Format(
                                StringRessources.ERR_EVENT_NOT_REGISTERED,
                                whichEvent));
                    }
                    if (!m_Observers.ContainsKey(whichEvent.Name))
                    {
                        throw new ASObserverException(
                            string.Format(
                                StringRessources
                                    .ERR_NOT_SUBSCRIBING_FOR_EVENT,
                                whichEvent.Name));
                    }

                    // List.Remove drops only the first match, so the loop repeats until no copy of
                    // the observer is left.
                    while (m_Observers[whichEvent.Name].Count > 0 &&
                           m_Observers[whichEvent.Name].Remove(observer))
                    {
                            
                    }
                }
                else
                {
                    // A null event removes the observer from every list, including lists whose
                    // names are no longer in m_Events.
                    foreach (KeyValuePair<string, List<IObserver>> currKVP in
                        m_Observers)
                    {
                        if (currKVP.Value != null)
                        {
                            // iIdx holds the count before each Remove, so the loop continues while
                            // a removal succeeds and shrinks the list. For example, removing A
                            // from [A, B, A] runs twice and leaves [B].
                            for (int iIdx = currKVP.Value.Count;
                                 currKVP.Value.Remove(observer) && iIdx > currKVP.Value.Count;
                                 iIdx = currKVP.Value.Count)
                            {
                                
                            }
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Observer lists are copied under m_ExceptionLock, and an observer that throws stops
        /// delivery to the rest.
        /// </summary>
        protected void SendExceptionNotification <ExceptionType>(
            ExceptionType ex )
            where ExceptionType: ASException
        {
            if (ex == null)
            {
                throw new ASObserverException(new ArgumentNullException());
            }
            List<IObserver> observers = null;
            lock (m_ExceptionLock)
            {
                // The lookup uses typeof(ExceptionType), the compile-time type argument. Observers
                // registered for a base exception type are not reached when a derived type is
                // given as the argument.
                if (IsExceptionTypeRegistered(typeof (ExceptionType)))
                {
                    observers = new List<IObserver>(m_ExceptionObservers[typeof (ExceptionType)]);
                }
            }
            if (observers != null)
            {
                foreach (var currObserver in observers)
                {
                    currObserver.OnExceptionoccurred(ex);
                }
            }
        }

        public void RegisterForExceptionNotification <ExceptionType>(
            IObserver observer )
            where ExceptionType: ASException
        {
            if (observer == null)
            {
                throw new ASObserverException(new ArgumentNullException());
            }

            lock (m_ExceptionLock)
            {
                if (!IsExceptionTypeRegistered(typeof (ExceptionType)))
                {
                    m_ExceptionObservers.Add(typeof (ExceptionType),
                                              new List<IObserver>());
                }

                // There is no duplicate check, so an observer registered twice for a type receives
                // each notification twice.
                m_ExceptionObservers[typeof(ExceptionType)].Add(observer);
            }
        }

        /// <summary>
        /// Both callers hold m_ExceptionLock around this check.
        /// </summary>
        private bool IsExceptionTypeRegistered ( Type exType )
        {
            if (m_ExceptionObservers.ContainsKey(exType))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Notifies specified observer about the raised event
        /// </summary>
        protected virtual bool NotifyObserver ( IObserver observer ,
                                                 IEvent currEvent,
                                                 EventArgs args )
        {
            // Observers wrapped in AsyncObserverDecorater are updated on a new task and count as
            // successful at once. Their return value is not used, and their exceptions never reach
            // the catch in NotifyObservers; the continuation only logs faults.
            if (observer is AsyncObserverDecorater)
            {
                var task = new Task(() =>
                    observer.Update(this, currEvent, args));
                task.ContinueWith((t) =>
                {
                    if (t.IsFaulted)
                        s_Log.Warning("Unhandled exception occured in background async observer", t.Exception);
                });
                task.Start();
                return true;
            }
            // Any other observer runs on the calling thread, and its return value goes back to
            // NotifyObservers.
            return observer.Update(this, currEvent, args);
        }

        /// <summary>
        /// Counts list entries, so an observer subscribed twice counts twice; the result is 0 when
        /// the name has no list.
        /// </summary>
        protected virtual int NumberOfObservers ( ASEvent ev )
        {
            lock (m_ObserversLock)
            {
                return m_Observers.ContainsKey(ev.Name)
                           ? m_Observers[ev.Name].Count
                           : 0;
            }
        }
    }
}
