/*
 * Bundles the printer and scheduled flight planning settings, each in its own
 * ConfigurationEnvelope, so each part keeps a separate id, timestamp and specificity.
 */
using SelnoTix.Configuration.Contracts.PPS.Printer;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;

namespace SelnoTix.Configuration.Contracts.PPS
{
    public class PpsSettingsContract
    {
        public ConfigurationEnvelope<PrinterSettingsContract> PrinterSettings { get; set; }
        public ConfigurationEnvelope<ScheduledFlightPlanningSettingsContract> ScheduledFlightPlanningSettings { get; set; }
    }
}
