using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.UIUtilities.Annotations;
using SelnoTix.NavigationDatabase.Annotations;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.UIUtilities.RunwaySelector
{
    /// <summary>
    /// A class to hold the display information for runway items held in a ListBox on a UI </summary>
    /// <remarks>
    /// This class was created to support a user control that can display a list of runways.   The member elements
    /// of this class pull from the runway object it holds and present that information in a set of properties
    /// that can be easily displayed in any UI </remarks>
    public class RunwayDisplayItem : INotifyPropertyChanged
    {
        private ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(RunwayDisplayItem));

        /// <summary>
        /// Both delegates must be set before UpdateProcedureDataAsync runs, and they are called on
        /// a background task rather than the UI thread.
        /// </summary>
        private Func<IEnumerable<SidStarWrapper>> ProcedureListDelegate;
        private Func<Dictionary<string, List<string>>> NoUseProcedureListDelegate;
        private readonly object m_ProcedureDataLock = new object();
        private readonly object m_ProcedureUpdateLock = new object();

        public void SetProcedureListDelegate(Func<IEnumerable<SidStarWrapper>> procedureListDelegate)
        {
            ProcedureListDelegate = procedureListDelegate;
        }

        public void SetGetNoUseProceduresDelegate(Func<Dictionary<string, List<string>>> noUseProcedureListDelegate)
        {
            this.NoUseProcedureListDelegate = noUseProcedureListDelegate;
        }

        /// <summary>
        /// Equality and hashing follow the wrapped runway, so two display items for the same runway
        /// count as one.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null || !(obj is RunwayDisplayItem))
                return false;

            var other = (RunwayDisplayItem)obj;
            return this.m_Runway.Equals(other.Runway);
        }

        public override int GetHashCode()
        {
            return Runway.GetHashCode();
        }

        public static bool operator ==(RunwayDisplayItem n1, RunwayDisplayItem n2)
        {
            //If both are null, or both are same instance, return true.
            if (ReferenceEquals(n1, null) && ReferenceEquals(n2, null))
                return true;
            // Return false if one is null, but not the other
            if (ReferenceEquals(n1, null) || ReferenceEquals(n2, null))
                return false;

            return n1.Equals(n2);
        }

        public static bool operator !=(RunwayDisplayItem n1, RunwayDisplayItem n2)
        {
            return !(n1 == n2);
        }
        public string DisplayText
        {
            get
            {
                if (Runway == null)
                    return string.Empty;

                return Runway.Identifier;
            }

        }
        private IRunway m_Runway;

        public IRunway Runway
        {
            get { return m_Runway; }
            set { m_Runway = value; }
        }

        public IEnumerable<SidStarWrapper> ProcedureList { get; private set; }

        public Dictionary<string, List<string>> NoUseProcedureList { get; private set; }

        #region INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        /// <summary>
        /// Returns as soon as the task has started; the updates of two calls run one after the
        /// other.
        /// </summary>
        public void UpdateProcedureDataAsync()
        {
            lock(m_ProcedureDataLock)
            {
                var task = new Task(UpdateProcedureData);
                task.Start();
            }
        }

        private void UpdateProcedureData()
        {
            try
            {
               
                // If either delegate is unset or throws, the exception is only logged at debug
                // level and no change is raised, and ProcedureList may already hold the new value
                // while NoUseProcedureList keeps the old one.
                lock (m_ProcedureUpdateLock)
                {
                    ProcedureList = ProcedureListDelegate();
                    NoUseProcedureList = NoUseProcedureListDelegate();
                }
                // Only ProcedureList is announced, and on the background thread; listeners should
                // read NoUseProcedureList when it fires, since that property raises nothing of its
                // own.
                OnPropertyChanged("ProcedureList");
            }
            catch (Exception ex)
            {
                m_Log.DebugFormat("An exception occurred during update of proceduredata: {0}", ex);
            }
            
        }


    }
}
