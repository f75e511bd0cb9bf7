/*
 * Builds a scheduled flight planning settings contract from the legacy auto-upload values held in
 * the application-wide configuration. Each value is read from
 * ASConfiguration.EApplication.GenericInstance.ApplicationSettings into a local. The contract is
 * then filled field by field from those locals. The configuration instance must already be set up
 * before ReadData is called.
 */
using SelnoTix.Configuration.Contracts.PPS.Printer;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASUnits;
using PPS8SettingsMigrationTool.Interfaces;
using PPS8SettingsMigrationTool.MigrationHandler.ScheduledFlightPlanningSettings;
using ASConfiguration;

namespace PPS8SettingsMigrationTool.LegacyDataReader.ScheduledFlightPlanningSettings
{
    /// <summary>
    /// Implements the legacy reader interface that the scheduled flight planning migration handler
    /// uses as its data source.
    /// </summary>
    public class LegacyScheduledFlightPlanningSettingsDataReader:ILegacyScheduledFlightPlanningSettingsDataReader
    {
        /// <summary>
        /// Returned as object to satisfy the reader interface, so callers cast the result back to
        /// ScheduledFlightPlanningSettingsContract before use.
        /// </summary>
        public object ReadData(IUser user)
        {
            // Hour values such as this one and the filing and optimize hours further down are
            // passed on as strings, unchanged from the legacy settings.
            string uploadHours = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadHours;          
            bool allowUnderFuel = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadAllowUnderfuel;            
            bool acceptNoWind = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadAcceptNoWind; 
            bool allowCargoOffLoad = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadAllowCargoOffload; 
            bool allowPaxOffLoad =ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadAllowPaxOffload; 
            // The filter, route upload type and route source types are stored in the contract in
            // their ToString form rather than as their original types, so their text must match
            // what the receiving side expects.
            string autoUploadFilter =ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadFilter.ToString();
            bool allowDCTRoutes =ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadAllowDCTRoutes; 
            string allowRouteUploadType =ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadAllowRouteUploadType.ToString(); 
            string atCfilingHoursPriorSTD =ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadATCFilingHoursPriorSTD;
            int cargoDifference =ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadCargoDifference; 
            bool cleanOrphanedCBFlights =ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoCleanOrphanedCBFlight;
            bool enableOptimumFLAlternates = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadEnableOptimumFLAlternates;
            // The latest upload time before STD is turned into whole minutes. If InMinutes gives a
            // fractional value, the int cast drops the fraction, so 90.7 minutes becomes 90.
            int latestUpdateMinutes = (int)ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadLatestUploadTimeBeforeSTD.InMinutes();
            bool nextLegUnknownNoTankering = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadNextlegUnknownNoTankering;
            string optimizeRouteHours = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoOptimizeRouteHours;
            int paxDifference = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadPaxDifference;
            string useAlternateRouteFromType = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadUseAlternateRouteFromType.ToString();
            string useRouteFromType = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadUseRouteFromType.ToString();
            int zeroFuelMassDifference=ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AutoUploadZeroFuelMassDifference;


            // Maps each local onto the contract field of matching meaning. The
            // AutoCleanOrphanedCBFlight setting ends up as CleanOrphanedCBFlights, and the latest
            // upload time ends up as LatestUpdateMinutes.
            return new ScheduledFlightPlanningSettingsContract()
            {
                UploadHours = uploadHours,
                AllowUnderfuel =allowUnderFuel,
                AcceptNoWind =acceptNoWind,
                AllowCargoOffload = allowCargoOffLoad,
                AllowPaxOffload =allowPaxOffLoad,
                AutoUploadFilter =autoUploadFilter,
                AllowDCTRoutes = allowDCTRoutes,
                AllowRouteUploadType = allowRouteUploadType,
                ATCFilingHoursPriorSTD =atCfilingHoursPriorSTD,
                CargoDifference =cargoDifference,
                CleanOrphanedCBFlights =cleanOrphanedCBFlights,
                EnableOptimumFLAlternates = enableOptimumFLAlternates,
                LatestUpdateMinutes = latestUpdateMinutes,
                NextLegUnknownNoTankering = nextLegUnknownNoTankering,
                OptimizeRouteHours =optimizeRouteHours,
                PaxDifference =paxDifference,
                UseAlternateRouteFromType = useAlternateRouteFromType,
                UseRouteFromType = useRouteFromType,
                ZeroFuelMassDifference = zeroFuelMassDifference
            };
        }
    }
}
