/*
 * Holds RCF fuel percentages and ERA flags. Only a change to IsRCFERAFlight raises
 * RCFSettingsChanged, so the percentages and other flags change silently.
 */
using System;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public class RcfSettings
    {
        public event EventHandler RCFSettingsChanged;

        public int RCFFuelDPDestPercentage { get; set; }
        public int RCFFuelDepRCFDest2Percentage { get; set; }
        public int RCFFuelDepDest2IfERAEnabledPercentage { get; set; }
        public int RCFFuelDEST2ALTNPercentage { get; set; }
        public bool IsERAAirportRequired { get; set; }
        private bool m_IsRCFERAFlight;
        public bool IsRCFERAFlight
        {
            get
            {
                return m_IsRCFERAFlight;
            }
            // Raises the event on every assignment, even when the value stays the same.
            set
            {
                m_IsRCFERAFlight = value;
                RaiseRCFSettingsChanged();
            }
        }

        private void RaiseRCFSettingsChanged()
        {
            // The local copy keeps a handler removed between the check and the call from leaving a
            // null; the event arguments are passed as null.
            EventHandler eventHandler = RCFSettingsChanged;
            if (eventHandler != null)
            {
                eventHandler(this, null);
            }
        }
        public bool HaveSettingsBeenInitialized { get; set; }
    }
}
