/*
 * One checkable calendar month for a CustomizedHistoricalWindsViewModel: setting IsChecked
 * notifies bindings, has the parent update its collection, then raises CheckedChanged.
 */
using System;
using SelnoTix.UIInfrastructure.ViewModels;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class SelectedMonth : ASViewModelBase
    {
        public EventHandler CheckedChanged;
        private bool m_checked;
        private CustomizedHistoricalWindsViewModel m_parent;
        private DateTime m_nameExtension;
        private int m_id;

        public SelectedMonth(CustomizedHistoricalWindsViewModel parent, int id)
        {
            m_parent = parent;
            m_id = id;
            // The id is a zero-based month index, so id 2 gives March; an id outside 0 to 11 makes
            // the DateTime constructor throw.
            m_nameExtension = new DateTime(2000, m_id + 1, 1);
        }

        public bool IsChecked
        {
            get { return m_checked; }
            set 
            { 
                // These steps run on every assignment, even when the value is unchanged.
                m_checked = value;
                RaisePropertyChanged(() => this.IsChecked);
                m_parent.UpdateCollection();
                OnCheckedChanged();
            }
        }

        private void OnCheckedChanged()
        {
            if (this.CheckedChanged != null)
                this.CheckedChanged(null, null);
        }

        public string Name
        {  get {
            // The invariant culture keeps the English month name whatever the UI culture.
            return this.m_nameExtension.ToString("MMMM", System.Globalization.CultureInfo.InvariantCulture);
                } 
        }

        public int ID
        {
            get { return this.m_id; }
        }

        public DateTime NameExtension
        {
            get { return this.m_nameExtension; }
        }
    }


}
