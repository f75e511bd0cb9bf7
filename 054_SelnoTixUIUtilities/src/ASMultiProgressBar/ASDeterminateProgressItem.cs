/*
 * A progress item that carries a completion percentage; setting ProgressInPercent raises a change
 * notification so bound views refresh.
 */
using System;

namespace SelnoTix.UIUtilities.ASMultiProgressBar
{
    public class ASDeterminateProgressItem : ASProgressItem
    {
        private int m_progressProcent;

        public int ProgressInPercent
        {
            get { return m_progressProcent; }
            // The value is stored as given, with no clamp to 0–100.
            set { m_progressProcent = value;
                NotifyPropertyChanged("ProgressInPercent");
            }
        }

        public ASDeterminateProgressItem(string loadingItemName, string loadingText, Guid moduleId) : base(loadingItemName, loadingText, moduleId)
        {
        }
    }
}
