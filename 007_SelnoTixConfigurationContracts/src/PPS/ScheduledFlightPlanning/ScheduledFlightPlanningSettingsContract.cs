/*
 * Flat scheduled flight planning settings: hour windows and filters as strings, integer minutes
 * and difference thresholds, and boolean permissions for offloads, underfuel, wind, routes and
 * alternates.
 */
namespace SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning
{
    public class ScheduledFlightPlanningSettingsContract
    {
        /// <summary>
        /// The hour values are strings, not numbers, so their format is left to whatever parses
        /// them.
        /// </summary>
        public string UploadHours { get; set; }
        public string AutoUploadFilter { get; set; }
        public string OptimizeRouteHours { get; set; }
        public string ATCFilingHoursPriorSTD { get; set; }
        /// <summary>
        /// These are plain ints; nothing here fixes their units or forbids negative values.
        /// </summary>
        public int LatestUpdateMinutes { get; set; }
        public int CargoDifference { get; set; }
        public int ZeroFuelMassDifference { get; set; }
        public int PaxDifference { get; set; }
        public bool AllowPaxOffload { get; set; }
        public bool AllowCargoOffload { get; set; }
        public bool AllowUnderfuel { get; set; }
        public bool AcceptNoWind { get; set; }
        public bool AllowDCTRoutes { get; set; }
        /// <summary>
        /// The route source choices are free strings rather than an enum, so any value is accepted
        /// here.
        /// </summary>
        public string AllowRouteUploadType{ get;set; }
        public string UseRouteFromType { get; set; }
        public string UseAlternateRouteFromType { get; set; }
        public bool CleanOrphanedCBFlights { get; set; }
        public bool EnableOptimumFLAlternates { get; set; }
        public bool NextLegUnknownNoTankering { get; set; }
    }
}
