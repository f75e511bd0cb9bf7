/*
 * Maps the scheduled flight planning contract fetched from its configuration API into 19 flat keys
 * under the ScheduledFlightPlanning section, ready for binding into the user's configuration.
 */
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider.ScheduledFlightPlanning
{
    public class WebApiScheduledFlightPlanningSettingsProvider : WebApiSettingsProvider<ScheduledFlightPlanningSettingsContract>
    {
        private const string ApiMethod = "/api/pps/scheduledflightplanning/configuration";

        public WebApiScheduledFlightPlanningSettingsProvider(WebApiSettingsOptions options) : base(options, ApiMethod) { }

        /// <summary>
        /// Runs on each fresh fetch and on each fallback to the offline cache; every key is
        /// overwritten each time and none is removed.
        /// </summary>
        protected override void SaveSettings(ScheduledFlightPlanningSettingsContract ScheduledFlightPlanningSettings)
        {
            // A member read with ?. gives a null value when unset. The key is then present but
            // holds null rather than keeping the value from an earlier load.
            Set("ScheduledFlightPlanning:UploadHours", ScheduledFlightPlanningSettings.UploadHours?.ToString());
            Set("ScheduledFlightPlanning:AutoUploadFilter", ScheduledFlightPlanningSettings.AutoUploadFilter?.ToString());
            Set("ScheduledFlightPlanning:OptimizeRouteHours", ScheduledFlightPlanningSettings.OptimizeRouteHours?.ToString());
            Set("ScheduledFlightPlanning:ATCFilingHoursPriorSTD", ScheduledFlightPlanningSettings.ATCFilingHoursPriorSTD?.ToString());
            // LatestUpdateMinutes through AllowDCTRoutes are converted with plain ToString and
            // have no null guard like the optional members above.
            Set("ScheduledFlightPlanning:LatestUpdateMinutes", ScheduledFlightPlanningSettings.LatestUpdateMinutes.ToString());
            Set("ScheduledFlightPlanning:CargoDifference", ScheduledFlightPlanningSettings.CargoDifference.ToString());
            Set("ScheduledFlightPlanning:ZeroFuelMassDifference", ScheduledFlightPlanningSettings.ZeroFuelMassDifference.ToString());
            Set("ScheduledFlightPlanning:PaxDifference", ScheduledFlightPlanningSettings.PaxDifference.ToString());
            Set("ScheduledFlightPlanning:AllowPaxOffload", ScheduledFlightPlanningSettings.AllowPaxOffload.ToString());
            Set("ScheduledFlightPlanning:AllowCargoOffload", ScheduledFlightPlanningSettings.AllowCargoOffload.ToString());
            Set("ScheduledFlightPlanning:AllowUnderfuel", ScheduledFlightPlanningSettings.AllowUnderfuel.ToString());
            Set("ScheduledFlightPlanning:AcceptNoWind", ScheduledFlightPlanningSettings.AcceptNoWind.ToString());
            Set("ScheduledFlightPlanning:AllowDCTRoutes", ScheduledFlightPlanningSettings.AllowDCTRoutes.ToString());
            // The three route type members are again read with ?. and become null values when
            // unset.
            Set("ScheduledFlightPlanning:AllowRouteUploadType", ScheduledFlightPlanningSettings.AllowRouteUploadType?.ToString());
            Set("ScheduledFlightPlanning:UseRouteFromType", ScheduledFlightPlanningSettings.UseRouteFromType?.ToString());
            Set("ScheduledFlightPlanning:UseAlternateRouteFromType", ScheduledFlightPlanningSettings.UseAlternateRouteFromType?.ToString());
            Set("ScheduledFlightPlanning:CleanOrphanedCBFlights", ScheduledFlightPlanningSettings.CleanOrphanedCBFlights.ToString());
            Set("ScheduledFlightPlanning:EnableOptimumFLAlternates", ScheduledFlightPlanningSettings.EnableOptimumFLAlternates.ToString());
            Set("ScheduledFlightPlanning:NextLegUnknownNoTankering", ScheduledFlightPlanningSettings.NextLegUnknownNoTankering.ToString());
        }
    }
}
