/*
 * Adds a selection flag and cached NOTAM and weather text to the airport validator for one
 * adequate airport, and gives each of the three its own change event. Setting IsSelected raises
 * IsSelectedChanged and then a property-changed notification. Setting NOTAMText or WXText raises
 * only NOTAMUpdated or WXUpdated. Every event is raised with null EventArgs.
 */
using System;

using SelnoTix.Domain.Airport.Validation;

namespace SelnoTix.FlightPlanning.ViewModel.AdequateAirports
{
    public class AdequateAirportDefinition : AirportValidator
    {
        #region Public Properties
        #region IsSelected
        private bool m_IsSelected;
        
        public event EventHandler IsSelectedChanged;

        public bool IsSelected
        {
            get { return m_IsSelected; }
            set
            {
                // There is no equality check, so assigning the same value still raises both
                // notifications.
                m_IsSelected = value;
                OnIsSelectedChanged(null);
                NotifyPropertyChanged("IsSelected" );
            }
        }

        void OnIsSelectedChanged(EventArgs e)
        {
            IsSelectedChanged?.Invoke(this, e);
        }
        #endregion IsSelected

        public DateTime NOTAMRefreshTime { get; set; }

        #region NOTAMText
        private string m_NotamText;

        public event EventHandler NOTAMUpdated;

        public string NOTAMText
        {
            get { return m_NotamText; }
            set
            {
                // Only NOTAMUpdated is raised here, with no property-changed notification, and
                // NOTAMRefreshTime is left for the caller to set.
                m_NotamText = value;
                OnNOTAMUpdated(null);
            }
        }

        protected virtual void OnNOTAMUpdated(EventArgs e)
        {
            NOTAMUpdated?.Invoke(this, e);
        }
        #endregion NOTAMText

        public DateTime WXRefreshTime { get; set; }

        #region WxText
        private string m_WxText;

        public event EventHandler WXUpdated;

        public string WXText
        {
            get { return m_WxText; }
            set
            {
                // As with NOTAMText, only WXUpdated fires and WXRefreshTime is not touched.
                m_WxText = value;
                OnWXUpdated(null);
            }
        }

        public bool ShouldBeUsedForDriftdown { get; set; }

        protected virtual void OnWXUpdated(EventArgs e)
        {
            WXUpdated?.Invoke(this, e);
        }
        #endregion WxText
        #endregion Public Properties
    }
}
