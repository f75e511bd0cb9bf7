/*
 * Wraps an aircraft contamination option as a selectable item for a runway analysis session.
 * IsSelected raises PropertyChanged only on an actual change, and ID reads through to the wrapped
 * option.
 */
using System;
using System.ComponentModel;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension;
using SelnoTix.FlightPlanning.Annotations;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.FlightPlanning.ViewModel.Runway_Analysis
{
    public class ACOptionViewItems : INotifyPropertyChanged
    {
        private bool m_IsSelected;

        /// <summary>
        /// isPreSelected sets the backing field directly, so no change notification is raised at
        /// construction.
        /// </summary>
        public ACOptionViewItems(RunwayAnalysisSessionViewModel parent, EAircraftContaminationOption option, bool isPreSelected = false)
        {
            m_IsSelected = isPreSelected;
            OriginalItem = option;
            Parent = parent;
        }

        public int ID => OriginalItem.ID;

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

        public EAircraftContaminationOption OriginalItem { get; set; }

        public RunwayAnalysisSessionViewModel Parent { get; set; }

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
                var log = ASLogManager.Instance.GetLogger(typeof(ACOptionViewItems));
                log.Warning("RaisePropertyChanged", e);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
    }
}
