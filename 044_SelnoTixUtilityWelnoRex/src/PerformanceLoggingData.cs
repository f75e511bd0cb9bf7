/*
 * Holds every timed action for one flight spec Gufi, grouped in a dictionary keyed by action Gufi.
 * AddAction creates and starts an action, and Stop finds the latest matching one and stops it.
 * GetPerformanceLog copies all actions and prints them ordered by start time. One private lock
 * guards changes to the dictionary and its lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SelnoTix.Utility.WelnoRex
{
    class PerformanceLoggingData
    {
        readonly Guid _flightSpecGufi;
        string _flightSpecDetails;

        object _actionCollectionLockObject = new object();

        public PerformanceLoggingData(Guid flightSpecGufi)
        {
            _flightSpecGufi = flightSpecGufi;
            ActionCollection = new Dictionary<Guid, List<PerformanceAction>>();
        }

        public Guid FlightSpecGufi { get { return _flightSpecGufi; } }

        public string FlightSpecDetails
        {
            get { return _flightSpecDetails; }
            set
            {
                // Null or empty values are ignored, so callers passing the default empty details
                // never erase details set earlier.
                if (!string.IsNullOrEmpty(value)) { _flightSpecDetails = value; }
            }
        }

        /// <summary>
        /// Files the action under the flight spec Gufi itself, which is the key the matching Stop
        /// overload without an action Gufi looks in.
        /// </summary>
        public void AddAction(PerformanceActionType actiontype, string comment)
        {
            AddAction(FlightSpecGufi, actiontype, comment);
        }

        /// <summary>
        /// Duplicates are allowed: starting the same type twice under one Gufi keeps both actions
        /// in the list, in call order.
        /// </summary>
        public void AddAction(Guid actiongufi, PerformanceActionType actiontype, string comment)
        {
            lock (_actionCollectionLockObject)
            {
                PerformanceAction pa = new PerformanceAction(actiongufi, actiontype, comment);

                // Create an entry in the dictionary for the actiongufi if it does not already exist
                if (! ActionCollection.ContainsKey(actiongufi))
                {
                    List<PerformanceAction> pal = new List<PerformanceAction>();
                    ActionCollection.Add(actiongufi, pal);
                }

                ActionCollection[actiongufi].Add(pa);

                pa.Start();
            }
        }

        public void Stop(PerformanceActionType actiontype, string comment)
        {
            Stop(FlightSpecGufi, actiontype, comment);
        }

        public void Stop(Guid actiongufi, PerformanceActionType actiontype, string comment)
        {
            lock (_actionCollectionLockObject)
            {
                if (ActionCollection.ContainsKey(actiongufi))
                {

                    // LastOrDefault picks the most recently added action of this type, so after
                    // two starts of one type every Stop hits the second and the first runs until
                    // the report stops it; an unknown Gufi or type is ignored.
                    PerformanceAction pa = ActionCollection[actiongufi].LastOrDefault(a => a.ActionType == actiontype);

                    if (pa != null)
                    {
                        // A null or empty comment keeps the one given at start.
                        if (!string.IsNullOrEmpty(comment))
                        {
                            pa.Comment = comment;
                        }

                        pa.Stop();
                    }
                }
            }
        }

        public Dictionary<Guid, List<PerformanceAction>> ActionCollection { get; set; }

        /// <summary>
        /// Copies the collection under the action lock before building the report.
        /// </summary>
        public string GetPerformanceLog()
        {
            StringBuilder sb = new StringBuilder();

            // The public setter can leave this null; null or empty both yield an empty string with
            // no header.
            if ((ActionCollection == null) || (!ActionCollection.Any()))
            {
                return sb.ToString();
            }

            sb.Append("*************************Performance log for Gufi******************************");
            sb.AppendLine();
            sb.Append(FlightSpecGufi.ToString());
            sb.AppendLine();
            sb.Append(FlightSpecDetails);
            sb.AppendLine();
            sb.Append("*******************************************************************************");
            sb.AppendLine();

            // Despite its name, this flag becomes true once an entry is written, so a blank line
            // separates entries but none comes before the first.
            bool first = false;

            List<PerformanceAction> pal = new List<PerformanceAction>();

            // Actions are copied into a local list under the lock, so sorting and formatting,
            // which stop running stopwatches, happen outside it.
            lock (_actionCollectionLockObject)
            {
                foreach (List<PerformanceAction> pa in ActionCollection.Values)
                {
                    foreach (PerformanceAction p in pa)
                    {
                        pal.Add(p);
                    }
                }
            }

            foreach (PerformanceAction a in pal.OrderBy(a => a.StartTime))
            {
                if (first) { sb.AppendLine(); }

                sb.AppendLine(a.ToString());
                first = true;
            }

            sb.Append("*******************************************************************************");
            sb.AppendLine();

            return sb.ToString();
        }
    }
}
