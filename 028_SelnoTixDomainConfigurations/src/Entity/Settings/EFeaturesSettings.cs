/*
 * Holds the company's feature switches as plain settable properties, plus two behaviours built on
 * them. SelectedFuelCheck turns the fuel check type and its value into one text. The data editor's
 * per-CSV switches live in two private maps that only the Set and Is methods touch. A caller must
 * set a file's switch before reading it, since a file never set reads as false. The visible and
 * editable maps are independent, so either can be true while the other is false.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.Configurations.Entity.Settings
{
    /// <summary>
    /// The company's feature settings (the "Features" division of the corporate settings, or the
    /// configuration service's features group), with the data editor's per-file CSV switches.
    /// Texts start empty, as the corporate settings file keeps no missing values.
    /// </summary>
    public class EFeaturesSettings : IEFeaturesSettings
    {
        /// <summary>
        /// Keys compare with ordinal ignore-case, so "Routes.csv" and "ROUTES.CSV" address one
        /// entry. The field is readonly, so only its contents change, through
        /// SetDataEditorCsvVisible.
        /// </summary>
        private readonly Dictionary<string, bool> m_CsvVisible = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Same key rule as the visible map, but read and written only by the editable pair of
        /// methods; nothing here ties it to visibility.
        /// </summary>
        private readonly Dictionary<string, bool> m_CsvEditable = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);

        public string AvoidFIRCommaSeparated { get; set; } = "";
        public string AvoidCountryCommaSeparated { get; set; } = "";
        public int PPSConsoleTimeoutSeconds { get; set; }
        public bool OptimumFlDefaultOn { get; set; }
        public SignatureSettings SignatureSetting { get; set; }
        public bool PerformGridMoraCheck { get; set; }
        public bool PerformTerrainAnalysisCheck { get; set; }
        public bool UseEasaFuelScheme { get; set; }
        public bool MelServiceEnabled { get; set; }
        public bool RouteDatabaseLocking { get; set; }
        public bool LocalTimeOn { get; set; }
        public bool CompanyFuelVisible { get; set; }
        public bool CompanyFuelEditable { get; set; }
        public string CompanyFuelAlias { get; set; } = "";
        public bool HoldingFuelVisible { get; set; }
        public bool HoldingFuelEditable { get; set; }
        public string HoldingFuelAlias { get; set; } = "";
        public string ExtraFuelAlias { get; set; } = "";
        public bool DisableAutomaticETOPSAddFuel { get; set; }
        public TypeOfOperationSettings TypeOfOperation { get; set; }
        public bool IncludeContingencyFuelInRcfHeader { get; set; }
        public bool IncludeTimeForContingencyFuel { get; set; }
        public int ContingencyFuelDepDest { get; set; }
        public int ContingencyFuelDepDestIfERAEnabled { get; set; }
        public bool IsERAAirportRequired { get; set; }
        public int ContingencyFuelDESTALTN { get; set; }
        public int RCFFuelDPDest { get; set; }
        public int RCFFuelDepRCFDest2 { get; set; }
        public int RCFFuelDepDest2IfERAEnabled { get; set; }
        public bool IsRCFERAAirportRequired { get; set; }
        public int RCFFuelDEST2ALTN { get; set; }
        public bool ExtraFuelTimeOn { get; set; }
        public MiniMapTypeSettings MiniMapType { get; set; }
        public bool UseNewWebservice { get; set; }
        public bool AutomaticLoadingOfCompanyRoutes { get; set; }
        public int MaxNumberOfCompanyRoutes { get; set; }
        public bool AutomaticLoadingOfRouteServiceRoutes { get; set; }
        public int MaxNumberOfRouteServiceRoutes { get; set; }
        public int MaxNumberOfCustomAutoRoutes { get; set; }
        public bool CanSelectRouteDuringRouteCompare { get; set; }
        public string SelectedRouteViewColumnName { get; set; } = "";
        public bool ShouldAddETOPSAirportsAsAdequates { get; set; }
        public bool ShouldAddADEPAirportAsAdequate { get; set; }
        public bool ShouldAddDESTAirportAsAdequate { get; set; }
        public bool ShouldAllowFilterAdequates { get; set; }
        public bool ShouldIncludeRifInAtcFpl { get; set; }
        public bool ShouldIncludeTaxiInAtcFpl { get; set; }
        public bool ShouldIncludeTOWInAtcFpl { get; set; }
        public AutoLogInSettings AutoLogInSettings { get; set; }
        public string CustomTypeOfFlightS { get; set; } = "";
        public string CustomTypeOfFlightN { get; set; } = "";
        public string CustomTypeOfFlightM { get; set; } = "";
        public string CustomTypeOfFlightG { get; set; } = "";
        public string CustomTypeOfFlightX { get; set; } = "";
        public bool DisableETOPS_EENT_EEXT { get; set; }
        public bool DisableETPPoints { get; set; }
        /// <summary>
        /// Read together with SelectedValueToFuelCheck by SelectedFuelCheck; the unit of that
        /// number comes from this choice, not from the number itself.
        /// </summary>
        public TypeOfFuelCheckSettings TypeOfFuelCheck { get; set; }
        public int SelectedValueToFuelCheck { get; set; }
        public bool FuelAndSpeedBiasVisible { get; set; }
        public bool FuelAndSpeedBiasEditable { get; set; }
        public bool ShouldUseMissedApproachForAlternateRoutes { get; set; }
        public bool AllowUsingEnrouteTransitionApproachesInsteadOfSTARs { get; set; }
        public bool ShouldAlwaysConnectApproachesToStars { get; set; }
        public bool IsolatedAerodromePNRVisible { get; set; }
        public bool AirportBelowMinReqRwyLengthVisible { get; set; }
        public bool ClimbDescendSpeedsHide { get; set; }
        public bool MainRouteSIDCollapsed { get; set; }
        public bool MainRouteSTARCollapsed { get; set; }
        public bool AlternateRouteSIDMissedApproachCollapsed { get; set; }
        public bool AlternateRouteSTARCollapsed { get; set; }
        public bool TaxiFuelTimeVisible { get; set; }
        public bool TaxiFuelTimeEditable { get; set; }
        public bool CommercialFlightNoVisible { get; set; }
        public bool CommercialFlightNoEditable { get; set; }
        public bool IsDryOperatingMassVisible { get; set; }
        public bool IsDryOperatingMassEditable { get; set; }
        public bool URFMilitaryIdVisible { get; set; }
        public bool URFMilitaryIdEditable { get; set; }
        public bool URFIdVisible { get; set; }
        public bool URFIdEditable { get; set; }
        public string URFIdFieldName { get; set; } = "";
        public bool EnableAutomaticRouteCompareCalculations { get; set; }
        public bool SaveSIDIdentInRouteDatabase { get; set; }
        public bool SaveSTARIdentInRouteDatabase { get; set; }

        /// <summary>
        /// The fuel check interval as text, e.g. "60 MINUTES" or "120 MILES"; empty when the fuel
        /// check is off.
        /// </summary>
        public string SelectedFuelCheck()
        {
            // Only the nautical-mile and minute cases yield text; any other value, including one
            // not named in the enum, falls to the default and gives an empty string.
            switch (TypeOfFuelCheck)
            {
                case TypeOfFuelCheckSettings.FuelCheckNM:
                    // The stored number is written unchanged with no conversion, so a value of 90
                    // gives "90 MILES", and 0 still gives "0 MILES" rather than an empty string.
                    return $"{SelectedValueToFuelCheck} MILES";
                case TypeOfFuelCheckSettings.FuelCheckMinutes:
                    return $"{SelectedValueToFuelCheck} MINUTES";
                default:
                    return "";
            }
        }

        /// <summary>
        /// CSV file names compare without case; a file never set is neither visible nor editable.
        /// </summary>
        public bool IsDataEditorCsvVisible(string iCsvKey)
        {
            bool value;
            // The null test comes first because TryGetValue throws on a null key. With && a
            // missing key returns false before value is read, and a present key returns its stored
            // flag, so an explicit false and a file never set look the same to the caller.
            return iCsvKey != null && m_CsvVisible.TryGetValue(iCsvKey, out value) && value;
        }

        public void SetDataEditorCsvVisible(string iCsvKey, bool iVisible)
        {
            // The indexer adds a new entry or overwrites an old one, so the last call for a file
            // wins whatever its casing; unlike the getter, a null key is not guarded and makes the
            // dictionary throw ArgumentNullException.
            m_CsvVisible[iCsvKey] = iVisible;
        }

        /// <summary>
        /// Consults only the editable map, so a file can report editable while
        /// IsDataEditorCsvVisible reports false; a caller needing both must check both.
        /// </summary>
        public bool IsDataEditorCsvEditable(string iCsvKey)
        {
            bool value;
            return iCsvKey != null && m_CsvEditable.TryGetValue(iCsvKey, out value) && value;
        }

        public void SetDataEditorCsvEditable(string iCsvKey, bool iEditable)
        {
            // Works like SetDataEditorCsvVisible: it adds or overwrites, the last call wins, and a
            // null key throws; setting editable does not make the file visible.
            m_CsvEditable[iCsvKey] = iEditable;
        }
    }
}
