/*
 * Writes an IEFeaturesSettings entity into the Features section of a corporate settings tree, one
 * key per setting, and then saves the tree. Most lines copy a property under a key string. For
 * each data editor CSV file, the entity is asked once for a visible flag and once for an editable
 * flag. All values are set before the single SaveToFile call at the end.
 */
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Domain.Configurations.Mediator.Adapters;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;

namespace SelnoTix.Domain.Configurations.Adapters
{
    public class MFeatureSettingsAdapter : MCorporateSettingsDivisionAdapter
    {
        public MFeatureSettingsAdapter(FSettingsTree corporateSettings) : base(corporateSettings)
        {

        }

        /// <summary>
        /// Overrides the base class's division name with Features; the other adapters return their
        /// own names.
        /// </summary>
        internal override string DivisionName
        {
            get
            {
                return "Features";
            }
        }

        /// <summary>
        /// Each line maps one property to a key string. The key, not the property name, is what
        /// gets stored, so the two can differ, and changing a key string moves the value to a
        /// different key.
        /// </summary>
        public void SaveSettings(IEFeaturesSettings settings)
        {
            // The key has a Ver2 suffix that the property name lacks.
            SetValue("PPSConsoleTimeoutSecondsVer2", settings.PPSConsoleTimeoutSeconds);

            SetValue("OptimumFlDefaultOn", settings.OptimumFlDefaultOn);

            SetValue("SignatureSetting", settings.SignatureSetting);

            // Four check and service switches, stored under keys identical to their property
            // names.
            SetValue("PerformGridMoraCheck", settings.PerformGridMoraCheck);
            SetValue("PerformTerrainAnalysisCheck", settings.PerformTerrainAnalysisCheck);
            SetValue("UseEasaFuelScheme", settings.UseEasaFuelScheme);
            SetValue("MelServiceEnabled", settings.MelServiceEnabled);

            SetValue("RouteDatabaseLocking", settings.RouteDatabaseLocking);

            // Stored under LocalTime, while the property is named LocalTimeOn.
            SetValue("LocalTime", settings.LocalTimeOn);

            // Company fuel and holding fuel each get a visible, an editable and an alias entry;
            // extra fuel below has an alias only.
            SetValue("CompanyFuelVisible", settings.CompanyFuelVisible);
            SetValue("CompanyFuelEditable", settings.CompanyFuelEditable);
            SetValue("CompanyFuelAlias", settings.CompanyFuelAlias);

            SetValue("HoldingFuelVisible", settings.HoldingFuelVisible);
            SetValue("HoldingFuelEditable", settings.HoldingFuelEditable);
            SetValue("HoldingFuelAlias", settings.HoldingFuelAlias);

            SetValue("ExtraFuelAlias", settings.ExtraFuelAlias);

            // Three ETOPS disable flags, each stored under its property's name.
            SetValue("DisableAutomaticETOPSAddFuel", settings.DisableAutomaticETOPSAddFuel);

            SetValue("DisableETOPS_EENT_EEXT", settings.DisableETOPS_EENT_EEXT);

            SetValue("DisableETPPoints", settings.DisableETPPoints);

            // The fuel check type, the value it selects and the operation type are written
            // together.
            SetValue("TypeOfFuelCheck", settings.TypeOfFuelCheck);
            SetValue("SelectedValueToFuelCheck", settings.SelectedValueToFuelCheck);
            SetValue("TypeOfOperation", settings.TypeOfOperation);
            
            // Contingency fuel options. DepDest and its IfERAEnabled variant are separate keys, as
            // in the RCF group below.
            SetValue("IncludeContingencyFuelInRcfHeader", settings.IncludeContingencyFuelInRcfHeader);
            SetValue("IncludeTimeForContingencyFuel", settings.IncludeTimeForContingencyFuel);
			SetValue("ContingencyFuelDepDest", settings.ContingencyFuelDepDest);
            SetValue("ContingencyFuelDepDestIfERAEnabled", settings.ContingencyFuelDepDestIfERAEnabled);
            SetValue("IsERAAirportRequired", settings.IsERAAirportRequired);
            SetValue("ContingencyFuelDESTALTN", settings.ContingencyFuelDESTALTN);

            // RCF fuel options, laid out like the contingency group above but with Dest2 in place
            // of Dest.
            SetValue("RCFFuelDPDest", settings.RCFFuelDPDest);
            SetValue("RCFFuelDepRCFDest2", settings.RCFFuelDepRCFDest2);
            SetValue("RCFFuelDepDest2IfERAEnabled", settings.RCFFuelDepDest2IfERAEnabled);
            SetValue("IsRCFERAAirportRequired", settings.IsRCFERAAirportRequired);
            SetValue("RCFFuelDEST2ALTN", settings.RCFFuelDEST2ALTN);

            SetValue("ExtraFuelTimeOn", settings.ExtraFuelTimeOn);

            // Stored under MiniMapType_v2, a key that differs from the property name MiniMapType.
            SetValue("MiniMapType_v2", settings.MiniMapType);

            SetValue("UseNewWebservice", settings.UseNewWebservice);

            // Company routes and route service routes each pair an automatic loading switch with a
            // maximum count.
            SetValue("AutomaticLoadingOfCompanyRoutes", settings.AutomaticLoadingOfCompanyRoutes);
            SetValue("MaxNumberOfCompanyRoutes", settings.MaxNumberOfCompanyRoutes);

            SetValue("AutomaticLoadingOfRouteServiceRoutes", settings.AutomaticLoadingOfRouteServiceRoutes);
            SetValue("MaxNumberOfRouteServiceRoutes", settings.MaxNumberOfRouteServiceRoutes);

            // Custom auto routes have only a maximum count, stored under a key with a Ver2 suffix.
            SetValue("MaxNumberOfCustomAutoRoutesVer2", settings.MaxNumberOfCustomAutoRoutes);

            // Route compare options: whether a route can be selected and the name of the selected
            // route view column.
            SetValue("CanSelectRouteDuringRouteCompare", settings.CanSelectRouteDuringRouteCompare);
            SetValue("SelectedRouteViewColumnName", settings.SelectedRouteViewColumnName);

            // Four switches for adding airports as adequates or filtering them.
            SetValue("ShouldAddETOPSAirportsAsAdequates", settings.ShouldAddETOPSAirportsAsAdequates);
            SetValue("ShouldAddADEPAirportAsAdequate", settings.ShouldAddADEPAirportAsAdequate);
            SetValue("ShouldAddDESTAirportAsAdequate", settings.ShouldAddDESTAirportAsAdequate);
            SetValue("ShouldAllowFilterAdequates", settings.ShouldAllowFilterAdequates);

            // Three flags for what goes into the ATC flight plan.
            SetValue("ShouldIncludeRifInAtcFpl", settings.ShouldIncludeRifInAtcFpl);
            SetValue("ShouldIncludeTaxiInAtcFpl", settings.ShouldIncludeTaxiInAtcFpl);
            SetValue("ShouldIncludeTOWInAtcFpl", settings.ShouldIncludeTOWInAtcFpl);
            // The cast stores the int value of AutoLogInSettings rather than a value of its own
            // type.
            SetValue("AutoLogInSettings", (int)settings.AutoLogInSettings);
            // Five custom flight type entries, one key for each letter suffix S, N, M, G and X.
            SetValue("CustomTypeOfFlightS", settings.CustomTypeOfFlightS);
            SetValue("CustomTypeOfFlightN", settings.CustomTypeOfFlightN);
            SetValue("CustomTypeOfFlightM", settings.CustomTypeOfFlightM);
            SetValue("CustomTypeOfFlightG", settings.CustomTypeOfFlightG);
            SetValue("CustomTypeOfFlightX", settings.CustomTypeOfFlightX);

            // A visible and editable pair for fuel and speed bias; several fields further down
            // follow the same pattern.
            SetValue("FuelAndSpeedBiasVisible", settings.FuelAndSpeedBiasVisible);
            SetValue("FuelAndSpeedBiasEditable", settings.FuelAndSpeedBiasEditable);

            // Three switches for missed approaches, enroute transitions and connecting approaches
            // to STARs.
            SetValue("ShouldUseMissedApproachForAlternateRoutes", settings.ShouldUseMissedApproachForAlternateRoutes);
            SetValue("AllowUsingEnrouteTransitionApproachesInsteadOfSTARs", settings.AllowUsingEnrouteTransitionApproachesInsteadOfSTARs);
            SetValue("ShouldAlwaysConnectApproachesToStars", settings.ShouldAlwaysConnectApproachesToStars);

            // Single visibility or hide flags with no editable counterpart.
            SetValue("IsolatedAerodromePNRVisible", settings.IsolatedAerodromePNRVisible);

            SetValue("AirportBelowMinReqRwyLengthVisible", settings.AirportBelowMinReqRwyLengthVisible);

            SetValue("ClimbDescendSpeedsHide", settings.ClimbDescendSpeedsHide);

            // Collapsed states for the SID, STAR and missed approach sections of the main and
            // alternate routes.
            SetValue("MainRouteSIDCollapsed", settings.MainRouteSIDCollapsed);
            SetValue("MainRouteSTARCollapsed", settings.MainRouteSTARCollapsed);
            SetValue("AlternateRouteSIDMissedApproachCollapsed", settings.AlternateRouteSIDMissedApproachCollapsed);
            SetValue("AlternateRouteSTARCollapsed", settings.AlternateRouteSTARCollapsed);

            // Visible and editable pairs for taxi fuel time, commercial flight number and dry
            // operating mass; the commercial flight number writes Editable before Visible.
            SetValue("TaxiFuelTimeVisible", settings.TaxiFuelTimeVisible);
            SetValue("TaxiFuelTimeEditable", settings.TaxiFuelTimeEditable);
            SetValue("CommercialFlightNoEditable", settings.CommercialFlightNoEditable);
            SetValue("CommercialFlightNoVisible", settings.CommercialFlightNoVisible);
            SetValue("IsDryOperatingMassVisible", settings.IsDryOperatingMassVisible);
            SetValue("IsDryOperatingMassEditable", settings.IsDryOperatingMassEditable);

            // The military URF id has a visible and editable pair; the plain URF id adds a field
            // name.
            SetValue("URFMilitaryIdVisible", settings.URFMilitaryIdVisible);
            SetValue("URFMilitaryIdEditable", settings.URFMilitaryIdEditable);

            SetValue("URFIdVisible", settings.URFIdVisible);
            SetValue("URFIdEditable", settings.URFIdEditable);
            SetValue("URFIdFieldName", settings.URFIdFieldName);

            // The FIR and country avoid lists, whose property and key names both say
            // CommaSeparated.
            SetValue("AvoidFIRCommaSeparated", settings.AvoidFIRCommaSeparated);
            SetValue("AvoidCountryCommaSeparated", settings.AvoidCountryCommaSeparated);

            SetValue("EnableAutomaticRouteCompareCalculations", settings.EnableAutomaticRouteCompareCalculations);

            // From here on, each data editor CSV file takes two keys, Is<Name>CsvVisible and
            // Is<Name>CsvEditable, filled by passing the file name to the entity's two lookup
            // methods. Adding a file needs both lines, with the same file name in each.
            SetValue("IsAcConfigCsvVisible", settings.IsDataEditorCsvVisible("acconfig.csv"));
            SetValue("IsAcConfigCsvEditable", settings.IsDataEditorCsvEditable("acconfig.csv"));

            SetValue("IsAddInfoCsvVisible", settings.IsDataEditorCsvVisible("addinfo.csv"));
            SetValue("IsAddInfoCsvEditable", settings.IsDataEditorCsvEditable("addinfo.csv"));

            SetValue("IsAdequateCsvVisible", settings.IsDataEditorCsvVisible("adequate.csv"));
            SetValue("IsAdequateCsvEditable", settings.IsDataEditorCsvEditable("adequate.csv"));

            SetValue("IsAftnAddrCsvVisible", settings.IsDataEditorCsvVisible("aftnaddr.csv"));
            SetValue("IsAftnAddrCsvEditable", settings.IsDataEditorCsvEditable("aftnaddr.csv"));

            SetValue("IsAptDataCsvVisible", settings.IsDataEditorCsvVisible("aptdata.csv"));
            SetValue("IsAptDataCsvEditable", settings.IsDataEditorCsvEditable("aptdata.csv"));

            SetValue("IsAutoUploadCsvVisible", settings.IsDataEditorCsvVisible("autoupload.csv"));
            SetValue("IsAutoUploadCsvEditable", settings.IsDataEditorCsvEditable("autoupload.csv"));

            SetValue("IsCallSignCsvVisible", settings.IsDataEditorCsvVisible("callsign.csv"));
            SetValue("IsCallSignCsvEditable", settings.IsDataEditorCsvEditable("callsign.csv"));

            SetValue("IsCrewCsvVisible", settings.IsDataEditorCsvVisible("crew.csv"));
            SetValue("IsCrewCsvEditable", settings.IsDataEditorCsvEditable("crew.csv"));

            SetValue("IsEmailCsvVisible", settings.IsDataEditorCsvVisible("email.csv"));
            SetValue("IsEmailCsvEditable", settings.IsDataEditorCsvEditable("email.csv"));

            SetValue("IsEraAltCsvVisible", settings.IsDataEditorCsvVisible("eraalt.csv"));
            SetValue("IsEraAltCsvEditable", settings.IsDataEditorCsvEditable("eraalt.csv"));

            SetValue("IsFuelCsvVisible", settings.IsDataEditorCsvVisible("fuel.csv"));
            SetValue("IsFuelCsvEditable", settings.IsDataEditorCsvEditable("fuel.csv"));

            SetValue("IsFuelRulesCsvVisible", settings.IsDataEditorCsvVisible("fuelrules.csv"));
            SetValue("IsFuelRulesCsvEditable", settings.IsDataEditorCsvEditable("fuelrules.csv"));

            SetValue("IsFuelStatCsvVisible", settings.IsDataEditorCsvVisible("fuelstat.csv"));
            SetValue("IsFuelStatCsvEditable", settings.IsDataEditorCsvEditable("fuelstat.csv"));

            SetValue("IsMelCsvVisible", settings.IsDataEditorCsvVisible("mel.csv"));
            SetValue("IsMelCsvEditable", settings.IsDataEditorCsvEditable("mel.csv"));

            // This file name is passed with exactly this casing, NoUpload.csv.
            SetValue("IsNoUploadCsvVisible", settings.IsDataEditorCsvVisible("NoUpload.csv"));
            SetValue("IsNoUploadCsvEditable", settings.IsDataEditorCsvEditable("NoUpload.csv"));

            SetValue("IsPermitCsvVisible", settings.IsDataEditorCsvVisible("permit.csv"));
            SetValue("IsPermitCsvEditable", settings.IsDataEditorCsvEditable("permit.csv"));

            SetValue("IsPpsPriceCsvVisible", settings.IsDataEditorCsvVisible("ppsprice.csv"));
            SetValue("IsPpsPriceCsvEditable", settings.IsDataEditorCsvEditable("ppsprice.csv"));

            SetValue("IsRaimCsvVisible", settings.IsDataEditorCsvVisible("raim.csv"));
            SetValue("IsRaimCsvEditable", settings.IsDataEditorCsvEditable("raim.csv"));

            SetValue("IsRmk18CsvVisible", settings.IsDataEditorCsvVisible("rmk18.csv"));
            SetValue("IsRmk18CsvEditable", settings.IsDataEditorCsvEditable("rmk18.csv"));

            SetValue("IsSidStarAvlbCsvVisible", settings.IsDataEditorCsvVisible("sidstaravlb.csv"));
            SetValue("IsSidStarAvlbCsvEditable", settings.IsDataEditorCsvEditable("sidstaravlb.csv"));

            SetValue("IsStdFuelCsvVisible", settings.IsDataEditorCsvVisible("stdfuel.csv"));
            SetValue("IsStdFuelCsvEditable", settings.IsDataEditorCsvEditable("stdfuel.csv"));

            SetValue("IsStdAltCsvVisible", settings.IsDataEditorCsvVisible("stdalt.csv"));
            SetValue("IsStdAltCsvEditable", settings.IsDataEditorCsvEditable("stdalt.csv"));

            SetValue("IsStdVianotviaCsvVisible", settings.IsDataEditorCsvVisible("stdvianotvia.csv"));
            SetValue("IsStdVianotviaCsvEditable", settings.IsDataEditorCsvEditable("stdvianotvia.csv"));

            SetValue("IsTaxiCsvVisible", settings.IsDataEditorCsvVisible("taxi.csv"));
            SetValue("IsTaxiCsvEditable", settings.IsDataEditorCsvEditable("taxi.csv"));

            SetValue("IsUserAptCsvVisible", settings.IsDataEditorCsvVisible("userapt.csv"));
            SetValue("IsUserAptCsvEditable", settings.IsDataEditorCsvEditable("userapt.csv"));

            SetValue("IsUserNavCsvVisible", settings.IsDataEditorCsvVisible("usernav.csv"));
            SetValue("IsUserNavCsvEditable", settings.IsDataEditorCsvEditable("usernav.csv"));

            // Two route database ident switches for SIDs and STARs, placed between the CSV pairs.
            SetValue("SaveSIDIdentInRouteDatabase", settings.SaveSIDIdentInRouteDatabase);
            SetValue("SaveSTARIdentInRouteDatabase", settings.SaveSTARIdentInRouteDatabase);


            // index.csv follows the same two-key pattern as the CSV files above.
            SetValue("IsIndexCsvVisible", settings.IsDataEditorCsvVisible("index.csv"));
            SetValue("IsIndexCsvEditable", settings.IsDataEditorCsvEditable("index.csv"));

            // A single save after every key is set, so one call writes all the feature values
            // together.
            SaveToFile();
        }
    }
}
