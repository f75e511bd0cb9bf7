/*
 * Wraps a flap configuration as a selectable item for a runway analysis session. IsSelected raises
 * PropertyChanged only on an actual change. FlapPhase reads through to the wrapped configuration.
 */
using System;
using System.ComponentModel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanning.Annotations;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.FlightPlanning.ViewModel.Runway_Analysis
{
    public class FlapsViewItems : INotifyPropertyChanged
    {
        /// <summary>
        /// Only the parent is set here; FlapSetting and OriginalItem are assigned afterwards.
        /// </summary>
        public FlapsViewItems(RunwayAnalysisSessionViewModel parent)
        {
            Parent = parent;
        }

        public string FlapSetting { get; set; }

        private bool m_IsSelected;
        public bool IsSelected
        {
            get => m_IsSelected;
            set
            {
                if (m_IsSelected != value)
                {
                    m_IsSelected = value;

                    RaisePropertyChanged("IsSelected");
                }
            }
        }

        public RunwayAnalysisSessionViewModel Parent { get; set; }

        /// <summary>
        /// Reading this before OriginalItem is assigned throws a NullReferenceException.
        /// </summary>
        public RunwayAnalysisFlightPhase FlapPhase => OriginalItem.FlightPhase;

        public SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft.IEAircraftFlapsConfiguration OriginalItem { get; set; }

        /// <summary>
        /// Copying the handler to a local keeps an unsubscribe between the check and the call from
        /// nulling it. An exception thrown by any subscriber is logged as a warning and swallowed,
        /// so the setter still completes.
        /// </summary>
        [NotifyPropertyChangedInvocator]
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            try
            {
                var handler = PropertyChanged;
                if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
            }
            catch (Exception e)
            {
                var log = ASLogManager.Instance.GetLogger(typeof(FlapsViewItems));
                log.Warning("RaisePropertyChanged", e);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
