using System;
using System.Collections.Generic;

namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    using SelnoTix.Utilities.ASDesignPatterns.Exceptions;
    using SelnoTix.Utility.ASErrorHandling;
    /// <summary>
    /// Composite events contains list of events combined via the AddEvent function.
    /// Only supports one payload(ASEventArgs) - for multiple payloads, the EventArgs type needs to be implemented, and AddEvent needs a 
    /// signature for multiple args.
    /// </summary>
    public class ASCompositeEvent : ASEvent
    {
        private List<Tuple<IEvent, EventArgs>> m_Events;

        /// <summary>
        /// A composite always holds at least one event, because a null first event throws.
        /// </summary>
        public ASCompositeEvent(string eventName, IEvent newEvent, EventArgs args = null)
            : base(eventName)
        {
            if(newEvent == null)
            {
                throw new ASObserverException(SeverityLevel.Critical, "Null event arg specified for composite event constructor.",
                    new NullReferenceException(), this);
            }
            m_Events = new List<Tuple<IEvent, EventArgs>>();
            m_Events.Add(new Tuple<IEvent, EventArgs>(newEvent, args));
        }

        public bool AddEvent(IEvent newEvent, EventArgs args = null)
        {
            // Nested composites are flattened. Their entries are copied at this moment, so later
            // additions to the inner composite are not seen here.
            if (newEvent is ASCompositeEvent)
            {
                ASCompositeEvent comp = newEvent as ASCompositeEvent;
                m_Events.AddRange(comp.m_Events);
            }
            else
            {
                m_Events.Add(new Tuple<IEvent,EventArgs>(newEvent, args));
            }

            // Always returns true. Null events and duplicates are accepted without checks.
            return true;
        }

        /// <summary>
        /// Returns the live list, so changes made by callers affect this composite.
        /// </summary>
        public List<Tuple<IEvent, EventArgs>> Events
        {
            get { return m_Events; }
        }
    }

    /// <summary>
    /// Event args with a progress member.
    /// </summary>
    public class ASProgressEventArgs : EventArgs
    {
        private readonly int m_progress;

        public ASProgressEventArgs(int prog)
        {
            m_progress = prog;
        }

        public int Progress
        {
            get { return m_progress; }
        }
    }
}
