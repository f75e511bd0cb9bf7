/*
 * Declares feature-level defaults in which every property has both get and set, plus four methods
 * that hold data editor CSV flags per key and one that returns the selected fuel check as a
 * string. The same code also declares several enums used as setting values here and in
 * IDomainSettings. Most enum members carry a System.ComponentModel Description label, but members
 * listed after the labelled ones have none.
 */
using ASInterfaces.UserInterfaces;
using System.ComponentModel;

namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// IEFeaturesSettings
    /// -------------------
    /// Default settings related to PPS Feature capabilities.
    /// </summary>
    public interface IEFeaturesSettings
    {
        /// <summary>
        /// These lists are held as single comma-separated strings, so splitting, trimming and
        /// treating an empty value fall to the code that reads them.
        /// </summary>
        string AvoidFIRCommaSeparated { get; set; }
        string AvoidCountryCommaSeparated { get; set; }
        /// <summary>
        /// A plain int count of seconds; the type puts no lower or upper bound on it.
        /// </summary>
        int PPSConsoleTimeoutSeconds { get; set; }
        bool OptimumFlDefaultOn { get; set; }
        SignatureSettings SignatureSetting { get; set; }
        bool PerformGridMoraCheck { get; set; }
        bool PerformTerrainAnalysisCheck { get; set; }
        bool UseEasaFuelScheme { get; set; }
        bool MelServiceEnabled { get; set; }
        bool RouteDatabaseLocking { get; set; }
        bool LocalTimeOn { get; set; }
        bool CompanyFuelVisible { get; set; }
        bool CompanyFuelEditable { get; set; }
        string CompanyFuelAlias { get; set; }
        bool HoldingFuelVisible { get; set; }
        bool HoldingFuelEditable { get; set; }
        string HoldingFuelAlias { get; set; }
        string ExtraFuelAlias { get; set; }
        bool DisableAutomaticETOPSAddFuel { get; set; }
        TypeOfOperationSettings TypeOfOperation { get; set; }
        bool IncludeContingencyFuelInRcfHeader { get; set; }
        bool IncludeTimeForContingencyFuel { get; set; }
        /// <summary>
        /// The contingency and RCF fuel values are plain ints with no unit in the type. Each
        /// IfERAEnabled value sits beside its base value, and IsERAAirportRequired and
        /// IsRCFERAAirportRequired are the flags named for them.
        /// </summary>
        int ContingencyFuelDepDest { get; set; }
        int ContingencyFuelDepDestIfERAEnabled { get; set; }
        bool IsERAAirportRequired { get; set; }
        int ContingencyFuelDESTALTN { get; set; }
        int RCFFuelDPDest { get; set; }
        int RCFFuelDepRCFDest2 { get; set; }
        int RCFFuelDepDest2IfERAEnabled { get; set; }
        bool IsRCFERAAirportRequired { get; set; }
        int RCFFuelDEST2ALTN { get; set; }
        bool ExtraFuelTimeOn { get; set; }

        /// <summary>
        /// Takes a MiniMapTypeSettings value, whose default when unset is Fir (0).
        /// </summary>
        MiniMapTypeSettings MiniMapType { get; set; }

        bool UseNewWebservice { get; set; }
        bool AutomaticLoadingOfCompanyRoutes { get; set; }
        /// <summary>
        /// The Max counts are ints with no bound in the type, so a reader must decide what zero or
        /// a negative limit means.
        /// </summary>
        int MaxNumberOfCompanyRoutes { get; set; }
        bool AutomaticLoadingOfRouteServiceRoutes { get; set; }
        int MaxNumberOfRouteServiceRoutes { get; set; }
        int MaxNumberOfCustomAutoRoutes { get; set; }
        bool CanSelectRouteDuringRouteCompare { get; set; }
        string SelectedRouteViewColumnName { get; set; }
        bool ShouldAddETOPSAirportsAsAdequates { get; set; }
        bool ShouldAddADEPAirportAsAdequate { get; set; }
        bool ShouldAddDESTAirportAsAdequate { get; set; }
        bool ShouldAllowFilterAdequates { get; set; }
        bool ShouldIncludeRifInAtcFpl { get; set; }
        bool ShouldIncludeTaxiInAtcFpl { get; set; }
        bool ShouldIncludeTOWInAtcFpl { get; set; }
        AutoLogInSettings AutoLogInSettings { get; set; }
        /// <summary>
        /// There is one custom string per flight type letter; each is independent and may be empty.
        /// </summary>
        string CustomTypeOfFlightS { get; set; }
        string CustomTypeOfFlightN { get; set; }
        string CustomTypeOfFlightM { get; set; }
        string CustomTypeOfFlightG { get; set; }
        string CustomTypeOfFlightX { get; set; }
        bool DisableETOPS_EENT_EEXT { get; set; }
        bool DisableETPPoints { get; set; }
        /// <summary>
        /// Returns a string, while TypeOfFuelCheck below holds the enum, so the two forms of the
        /// selection live side by side.
        /// </summary>
        string SelectedFuelCheck();

        TypeOfFuelCheckSettings TypeOfFuelCheck { get; set; }

        /// <summary>
        /// A plain int; nothing in the type ties it to the NM or Minutes choice made through
        /// TypeOfFuelCheck.
        /// </summary>
        int SelectedValueToFuelCheck { get; set; }

        bool FuelAndSpeedBiasVisible { get; set; }

        bool FuelAndSpeedBiasEditable { get; set; }

        bool ShouldUseMissedApproachForAlternateRoutes { get; set; }
        bool AllowUsingEnrouteTransitionApproachesInsteadOfSTARs { get; set; }
        bool ShouldAlwaysConnectApproachesToStars { get; set; }

        // Misc Settings
        bool IsolatedAerodromePNRVisible { get; set; }
        bool AirportBelowMinReqRwyLengthVisible { get; set; }
        bool ClimbDescendSpeedsHide { get; set; }

        bool MainRouteSIDCollapsed { get; set; }
        bool MainRouteSTARCollapsed { get; set; }
        bool AlternateRouteSIDMissedApproachCollapsed { get; set; }
        bool AlternateRouteSTARCollapsed { get; set; }

        bool TaxiFuelTimeVisible { get; set; }
        bool TaxiFuelTimeEditable { get; set; }

        bool CommercialFlightNoVisible { get; set; }
        bool CommercialFlightNoEditable { get; set; }

        bool IsDryOperatingMassVisible { get; set; }
        bool IsDryOperatingMassEditable { get; set; }

        // Data editor CSV display setting.
        bool IsDataEditorCsvVisible(string iCsvKey);
        /// <summary>
        /// Keyed by an arbitrary string, so CSV visibility and editability can be set per key
        /// without adding a property. Each flag has an Is and a Set method, and a key that was
        /// never set is left to the implementation.
        /// </summary>
        void SetDataEditorCsvVisible(string iCsvKey, bool iVisible);
        bool IsDataEditorCsvEditable(string iCsvKey);
        void SetDataEditorCsvEditable(string iCsvKey, bool iEditable);

        bool URFMilitaryIdVisible { get; set; }
        bool URFMilitaryIdEditable { get; set; }

        bool URFIdVisible { get; set; }
        bool URFIdEditable { get; set; }
        string URFIdFieldName { get; set; }

        bool EnableAutomaticRouteCompareCalculations { get; set; }
        bool SaveSIDIdentInRouteDatabase { get; set; }
        bool SaveSTARIdentInRouteDatabase { get; set; }
    }

    /// <summary>
    /// Values run from 0 (ValidRoute) to 5 (OnlyValidAtcRoutesAllowed) in declaration order. The
    /// last member has no Description, so a display built from that attribute has no label for it.
    /// </summary>
    public enum RouteUploadTypeSettings
    {
        [Description("Valid route")] ValidRoute,

        [Description("Non valid route")] NonValidRoute,

        [Description("First valid route")] FirstValidRoute,
        [Description("Strict")] Strict,
        [Description("Standard")] Standard,
        OnlyValidAtcRoutesAllowed,
    }
    
    /// <summary>
    /// The eleven labelled members take the values 0 to 10, and the ten unlabelled ones take 11 to
    /// 20, ending with None at 20. Some labels differ from member names, for example Regional on
    /// Outdoors, so match by member name, not by label.
    /// </summary>
    public enum MiniMapTypeSettings
    {
        [Description("FIR")] Fir,
        [Description("Default with FIR")] DefaultFIR,
        [Description("Default")] Default,
        [Description("Territories with FIR")] TerritoriesFIR,
        [Description("Territories")] Territories,
        [Description("Regional with FIR")] OutdoorsFir,
        [Description("Regional")] Outdoors,
        [Description("Satellite with FIR")] SatelliteFir,
        [Description("Satellite")] Satellite,
        [Description("Streets with FIR")] StreetsFir,
        [Description("Streets")] Streets,
        SelnoTixDefaultV2_unicode, SelnoTixDefaultV2_ascii, SelnoTixSimplifiedV2_unicode, SelnoTixSimplifiedV2_ascii, SelnoTixDetailedV2_unicode, SelnoTixDetailedV2_ascii, SelnoTixOceanicV2_unicode, SelnoTixOceanicV2_ascii, DegreesV2, None,
    }

    /// <summary>
    /// Off is 0, Automatic 1, Manual 2, and the unlabelled Callsign, Registration and
    /// BlankSignature are 3 to 5; the labels Auto On and Prompt for options belong to Automatic and
    /// Manual.
    /// </summary>
    public enum SignatureSettings
    {
        [Description("Off")] Off,
        [Description("Auto On")] Automatic,
        [Description("Prompt for options")] Manual,
        Callsign, Registration, BlankSignature,
    }

    /// <summary>
    /// None is 5, not 0, so default(TypeOfFuelCheckSettings) is DisabledFuelCheck.
    /// </summary>
    public enum TypeOfFuelCheckSettings
    {
        [Description("Disabled")] DisabledFuelCheck,
        [Description("NM")] FuelCheckNM,
        [Description("Minutes")] FuelCheckMinutes,
        Optional, Mandatory, None,
    }

    /// <summary>
    /// NOT_SET = 6 pins the value its position would give anyway (Classic 0 through Nothing 5).
    /// Inserting a member just before it would give two members the value 6, and
    /// default(TypeOfOperationSettings) is Classic, not NOT_SET.
    /// </summary>
    public enum TypeOfOperationSettings
    {
        [Description("Default fuel")] Classic,
        [Description("Fuel type 1")] FaaBasic,
        [Description("Fuel type 2")] FaaVariant1,
        CommercialOperation, DeadHeadFlight, Nothing,
        NOT_SET = 6,
    }

    /// <summary>
    /// Company is 0 and therefore the default; the order sets the values 0 to 3.
    /// </summary>
    public enum UseRouteFromTypeSettings
    {
        [Description("Company")] Company,
        [Description("Dynamic if no Company")] DynamicIfNoCompany,
        [Description("Dynamic and Company")] DynamicAndCompany,
        [Description("Previous")] Previous,
    }

    /// <summary>
    /// None is 0, so an unset UploadFilter reads as None.
    /// </summary>
    public enum UploadFilter
    {
        [Description("None")] None,
        [Description("Include (autoUpload)")] Include,
        [Description("Exclude (noUpload)")] Exclude,
    }
}
