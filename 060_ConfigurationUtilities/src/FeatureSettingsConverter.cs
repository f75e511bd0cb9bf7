/*
 * Turns the model's FeaturesSettings into an EFeaturesSettings in two steps. First, an object
 * initializer copies the scalar, string and boolean features and routes the five enum-valued ones
 * through ConfigurationHelper's converters. Then a helper sets visible and editable flags for each
 * data editor CSV file through methods keyed by file name. Null input yields null and nothing is
 * built. A new feature needs a line in the initializer, or a pair of calls in the helper if it
 * concerns a CSV file.
 */
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Business.Configuration.Model;

namespace ConfigurationUtilities
{
    /// <summary>
    /// The class is stateless; its public method and helper act only on the objects passed in.
    /// </summary>
    public class FeatureSettingsConverter
    {
        /// <summary>
        /// Most model properties are read through Bool, Ver2 or _v2 variants and land on targets
        /// without the suffix. For example, PPSConsoleTimeoutSecondsVer2 feeds
        /// PPSConsoleTimeoutSeconds and MiniMapType_v2 feeds MiniMapType. Unmatched enum values
        /// become BlankSignature for SignatureSetting, Nothing for TypeOfOperation, and None for
        /// MiniMapType, AutoLogInSettings and TypeOfFuelCheck. Other values, such as the route
        /// limits, the contingency and RCF fuel fields and the comma-separated avoid lists, are
        /// copied as they are, with no range or format check.
        /// </summary>
        public static IEFeaturesSettings ConvertSettings(FeaturesSettings settings)
        {
            if (settings == null)
            {
                // A missing feature section gives null rather than an object with default values,
                // so callers must check for null before reading any feature.
                return null;
            }
            // Enum-valued settings go through the ConfigurationHelper converters, so unknown
            // values get those methods' defaults (Default, Classic or Off) instead of
            // failing.
            var retval = new EFeaturesSettings
            {
                PPSConsoleTimeoutSeconds = settings.PPSConsoleTimeoutSecondsVer2,
                OptimumFlDefaultOn = settings.OptimumFlDefaultOnBool,
                SignatureSetting = ConfigurationHelper.ConvertSignatureSetting(settings.SignatureSetting),
                PerformGridMoraCheck = settings.PerformGridMoraCheckBool,
                PerformTerrainAnalysisCheck = settings.PerformTerrainAnalysisCheckBool,
                UseEasaFuelScheme = settings.UseEasaFuelSchemeBool,
                MelServiceEnabled = settings.MelServiceEnabledBool,
                RouteDatabaseLocking = settings.RouteDatabaseLockingBool,
                LocalTimeOn = settings.LocalTimeOnBool,
                DisableAutomaticETOPSAddFuel = settings.DisableAutomaticETOPSAddFuelBool,
                DisableETOPS_EENT_EEXT = settings.DisableETOPS_EENT_EEXTBool,
                DisableETPPoints = settings.DisableETPPointsBool,
                SelectedValueToFuelCheck = settings.SelectedValueToFuelCheck,
                TypeOfOperation = ConfigurationHelper.ConvertTypeOfOperation(settings.TypeOfOperation),
                ExtraFuelTimeOn = settings.ExtraFuelTimeOnBool,
                MiniMapType = ConfigurationHelper.ConvertMiniMapType(settings.MiniMapType_v2),
                UseNewWebservice = settings.UseNewWebserviceBool,
                AutomaticLoadingOfCompanyRoutes = settings.AutomaticLoadingOfCompanyRoutesBool,
                MaxNumberOfCompanyRoutes = settings.MaxNumberOfCompanyRoutes,
                AutomaticLoadingOfRouteServiceRoutes = settings.AutomaticLoadingOfRouteServiceRoutesBool,
                MaxNumberOfRouteServiceRoutes = settings.MaxNumberOfRouteServiceRoutes,
                MaxNumberOfCustomAutoRoutes = settings.MaxNumberOfCustomAutoRoutesVer2,
                CanSelectRouteDuringRouteCompare = settings.CanSelectRouteDuringRouteCompareBool,
                SelectedRouteViewColumnName = settings.SelectedRouteViewColumnName,
                ShouldAddETOPSAirportsAsAdequates = settings.ShouldAddETOPSAirportsAsAdequatesBool,
                ShouldAddADEPAirportAsAdequate = settings.ShouldAddADEPAirportAsAdequateBool,
                ShouldAddDESTAirportAsAdequate = settings.ShouldAddDESTAirportAsAdequateBool,
                ShouldAllowFilterAdequates = settings.ShouldAllowFilterAdequatesBool,
                ShouldIncludeRifInAtcFpl = settings.ShouldIncludeRifInAtcFplBool,
                ShouldIncludeTaxiInAtcFpl = settings.ShouldIncludeTaxiInAtcFplBool,
                ShouldIncludeTOWInAtcFpl = settings.ShouldIncludeTOWInAtcFplBool,
                AutoLogInSettings = ConfigurationHelper.ConvertAutoLogInSettings(settings.AutoLogInSettings),
                IncludeContingencyFuelInRcfHeader = settings.IncludeContingencyFuelInRcfHeaderBool,
                IncludeTimeForContingencyFuel = settings.IncludeTimeForContingencyFuelBool,
                ContingencyFuelDepDest = settings.ContingencyFuelDepDest,
                ContingencyFuelDepDestIfERAEnabled = settings.ContingencyFuelDepDestIfERAEnabled,
                IsERAAirportRequired = settings.IsERAAirportRequiredBool,
                ContingencyFuelDESTALTN = settings.ContingencyFuelDESTALTN,
                RCFFuelDPDest = settings.RCFFuelDPDest,
                RCFFuelDepRCFDest2 = settings.RCFFuelDepRCFDest2,
                RCFFuelDepDest2IfERAEnabled = settings.RCFFuelDepDest2IfERAEnabled,
                IsRCFERAAirportRequired = settings.IsRCFERAAirportRequiredBool,
                RCFFuelDEST2ALTN = settings.RCFFuelDEST2ALTN,
                CustomTypeOfFlightS = settings.CustomTypeOfFlightS,
                CustomTypeOfFlightN = settings.CustomTypeOfFlightN,
                CustomTypeOfFlightM = settings.CustomTypeOfFlightM,
                CustomTypeOfFlightG = settings.CustomTypeOfFlightG,
                CustomTypeOfFlightX = settings.CustomTypeOfFlightX,
                ShouldUseMissedApproachForAlternateRoutes = settings.ShouldUseMissedApproachForAlternateRoutesBool,
                AllowUsingEnrouteTransitionApproachesInsteadOfSTARs = settings.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool,
                ShouldAlwaysConnectApproachesToStars = settings.ShouldAlwaysConnectApproachesToStarsBool,
                IsolatedAerodromePNRVisible = settings.IsolatedAerodromePNRVisibleBool,
                AirportBelowMinReqRwyLengthVisible = settings.AirportBelowMinReqRwyLengthVisibleBool,
                ClimbDescendSpeedsHide = settings.ClimbDescendSpeedsHideBool,
                MainRouteSIDCollapsed = settings.MainRouteSIDCollapsedBool,
                MainRouteSTARCollapsed = settings.MainRouteSTARCollapsedBool,
                AlternateRouteSIDMissedApproachCollapsed = settings.AlternateRouteSIDMissedApproachCollapsedBool,
                AlternateRouteSTARCollapsed = settings.AlternateRouteSTARCollapsedBool,
                TaxiFuelTimeVisible = settings.TaxiFuelTimeVisibleBool,
                TaxiFuelTimeEditable = settings.TaxiFuelTimeEditableBool,
                CommercialFlightNoVisible = settings.CommercialFlightNoVisibleBool,
                CommercialFlightNoEditable = settings.CommercialFlightNoEditableBool,
                FuelAndSpeedBiasVisible = settings.FuelAndSpeedBiasVisibleBool,
                FuelAndSpeedBiasEditable = settings.FuelAndSpeedBiasEditableBool,
                IsDryOperatingMassVisible = settings.IsDryOperatingMassVisibleBool,
                IsDryOperatingMassEditable = settings.IsDryOperatingMassEditableBool,
                CompanyFuelVisible = settings.CompanyFuelVisibleBool,
                CompanyFuelEditable = settings.CompanyFuelEditableBool,
                CompanyFuelAlias = settings.CompanyFuelAlias,
                HoldingFuelVisible = settings.HoldingFuelVisibleBool,
                HoldingFuelEditable = settings.HoldingFuelEditableBool,
                HoldingFuelAlias = settings.HoldingFuelAlias,
                ExtraFuelAlias = settings.ExtraFuelAlias,
                URFMilitaryIdVisible = settings.URFMilitaryIdVisibleBool,
                URFMilitaryIdEditable = settings.URFMilitaryIdEditableBool,
                URFIdVisible = settings.URFIdVisibleBool,
                URFIdEditable = settings.URFIdEditableBool,
                URFIdFieldName = settings.URFIdFieldName,
                AvoidFIRCommaSeparated = settings.AvoidFIRCommaSeparated,
                AvoidCountryCommaSeparated = settings.AvoidCountryCommaSeparated,
                EnableAutomaticRouteCompareCalculations = settings.EnableAutomaticRouteCompareCalculationsBool,
                SaveSIDIdentInRouteDatabase = settings.SaveSIDIdentInRouteDatabaseBool,
                SaveSTARIdentInRouteDatabase = settings.SaveSTARIdentInRouteDatabaseBool,
                TypeOfFuelCheck = ConfigurationHelper.ConvertTypeOfFuelCheck(settings.TypeOfFuelCheck)
            };
            // The CSV flags are set after construction because they go through
            // SetDataEditorCsvVisible and SetDataEditorCsvEditable calls on the built object, not
            // through properties an initializer could assign.
            SetDataEditorCsvEditableVisibles(retval, settings);
            // The returned object is the same instance the helper has just updated.
            return retval;
        }

        /// <summary>
        /// Makes two calls for each of 27 data editor files, visible first and editable second, 54
        /// calls in all. The two flags are passed on independently. For example, with
        /// IsFuelCsvVisibleBool false and IsFuelCsvEditableBool true, fuel.csv gets visible false
        /// and editable true, and nothing here reconciles them. A file absent from this list gets
        /// no call.
        /// </summary>
        private static void SetDataEditorCsvEditableVisibles(IEFeaturesSettings retval, FeaturesSettings settings)
        {
            // Each file name literal is the key the flags are stored under. Each pair must read
            // the model properties named for that same file; a pair that reads another file's
            // properties passes the wrong flags without any error.
            retval.SetDataEditorCsvVisible("acconfig.csv", settings.IsAcConfigCsvVisibleBool);
            retval.SetDataEditorCsvEditable("acconfig.csv", settings.IsAcConfigCsvEditableBool);
            retval.SetDataEditorCsvVisible("addinfo.csv", settings.IsAddInfoCsvVisibleBool);
            retval.SetDataEditorCsvEditable("addinfo.csv", settings.IsAddInfoCsvEditableBool);
            retval.SetDataEditorCsvVisible("adequate.csv", settings.IsAdequateCsvVisibleBool);
            retval.SetDataEditorCsvEditable("adequate.csv", settings.IsAdequateCsvEditableBool);
            retval.SetDataEditorCsvVisible("aftnaddr.csv", settings.IsAftnAddrCsvVisibleBool);
            retval.SetDataEditorCsvEditable("aftnaddr.csv", settings.IsAftnAddrCsvEditableBool);
            retval.SetDataEditorCsvVisible("aptdata.csv", settings.IsAptDataCsvVisibleBool);
            retval.SetDataEditorCsvEditable("aptdata.csv", settings.IsAptDataCsvEditableBool);
            retval.SetDataEditorCsvVisible("autoupload.csv", settings.IsAutoUploadCsvVisibleBool);
            retval.SetDataEditorCsvEditable("autoupload.csv", settings.IsAutoUploadCsvEditableBool);
            retval.SetDataEditorCsvVisible("callsign.csv", settings.IsCallSignCsvVisibleBool);
            retval.SetDataEditorCsvEditable("callsign.csv", settings.IsCallSignCsvEditableBool);
            retval.SetDataEditorCsvVisible("crew.csv", settings.IsCrewCsvVisibleBool);
            retval.SetDataEditorCsvEditable("crew.csv", settings.IsCrewCsvEditableBool);
            retval.SetDataEditorCsvVisible("email.csv", settings.IsEmailCsvVisibleBool);
            retval.SetDataEditorCsvEditable("email.csv", settings.IsEmailCsvEditableBool);
            retval.SetDataEditorCsvVisible("eraalt.csv", settings.IsEraAltCsvVisibleBool);
            retval.SetDataEditorCsvEditable("eraalt.csv", settings.IsEraAltCsvEditableBool);
            retval.SetDataEditorCsvVisible("fuel.csv", settings.IsFuelCsvVisibleBool);
            retval.SetDataEditorCsvEditable("fuel.csv", settings.IsFuelCsvEditableBool);
            retval.SetDataEditorCsvVisible("fuelrules.csv", settings.IsFuelRulesCsvVisibleBool);
            retval.SetDataEditorCsvEditable("fuelrules.csv", settings.IsFuelRulesCsvEditableBool);
            retval.SetDataEditorCsvVisible("fuelstat.csv", settings.IsFuelStatCsvVisibleBool);
            retval.SetDataEditorCsvEditable("fuelstat.csv", settings.IsFuelStatCsvEditableBool);
            retval.SetDataEditorCsvVisible("mel.csv", settings.IsMelCsvVisibleBool);
            retval.SetDataEditorCsvEditable("mel.csv", settings.IsMelCsvEditableBool);
            // NoUpload.csv is the one name written with capitals. Whether a lookup with different
            // casing finds it depends on how the settings object compares keys.
            retval.SetDataEditorCsvVisible("NoUpload.csv", settings.IsNoUploadCsvVisibleBool);
            retval.SetDataEditorCsvEditable("NoUpload.csv", settings.IsNoUploadCsvEditableBool);
            retval.SetDataEditorCsvVisible("permit.csv", settings.IsPermitCsvVisibleBool);
            retval.SetDataEditorCsvEditable("permit.csv", settings.IsPermitCsvEditableBool);
            retval.SetDataEditorCsvVisible("ppsprice.csv", settings.IsPpsPriceCsvVisibleBool);
            retval.SetDataEditorCsvEditable("ppsprice.csv", settings.IsPpsPriceCsvEditableBool);
            retval.SetDataEditorCsvVisible("raim.csv", settings.IsRaimCsvVisibleBool);
            retval.SetDataEditorCsvEditable("raim.csv", settings.IsRaimCsvEditableBool);
            retval.SetDataEditorCsvVisible("rmk18.csv", settings.IsRmk18CsvVisibleBool);
            retval.SetDataEditorCsvEditable("rmk18.csv", settings.IsRmk18CsvEditableBool);
            retval.SetDataEditorCsvVisible("sidstaravlb.csv", settings.IsSidStarAvlbCsvVisibleBool);
            retval.SetDataEditorCsvEditable("sidstaravlb.csv", settings.IsSidStarAvlbCsvEditableBool);
            retval.SetDataEditorCsvVisible("stdfuel.csv", settings.IsStdFuelCsvVisibleBool);
            retval.SetDataEditorCsvEditable("stdfuel.csv", settings.IsStdFuelCsvEditableBool);
            retval.SetDataEditorCsvVisible("stdalt.csv", settings.IsStdAltCsvVisibleBool);
            retval.SetDataEditorCsvEditable("stdalt.csv", settings.IsStdAltCsvEditableBool);
            retval.SetDataEditorCsvVisible("stdvianotvia.csv", settings.IsStdVianotviaCsvVisibleBool);
            retval.SetDataEditorCsvEditable("stdvianotvia.csv", settings.IsStdVianotviaCsvEditableBool);
            retval.SetDataEditorCsvVisible("taxi.csv", settings.IsTaxiCsvVisibleBool);
            retval.SetDataEditorCsvEditable("taxi.csv", settings.IsTaxiCsvEditableBool);
            retval.SetDataEditorCsvVisible("userapt.csv", settings.IsUserAptCsvVisibleBool);
            retval.SetDataEditorCsvEditable("userapt.csv", settings.IsUserAptCsvEditableBool);
            retval.SetDataEditorCsvVisible("usernav.csv", settings.IsUserNavCsvVisibleBool);
            retval.SetDataEditorCsvEditable("usernav.csv", settings.IsUserNavCsvEditableBool);
            retval.SetDataEditorCsvVisible("index.csv", settings.IsIndexCsvVisibleBool);
            retval.SetDataEditorCsvEditable("index.csv", settings.IsIndexCsvEditableBool);
        }
    }
}
