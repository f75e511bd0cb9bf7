/*
 * Holds feature configuration where most switches are int properties, each paired with a read-only
 * Bool property that is true only when the int equals DefaultSettingStatus.On, so any other stored
 * number reads as off. Other members are enums, counts, free strings and fuel label aliases whose
 * fallback text follows UseEasaFuelScheme at read time. SelectedFuelCheck turns the fuel check
 * type and value into text. The two DataEditor methods match a CSV key case-insensitively against
 * CsvFiles descriptions and return the matching flag. Derived values are computed on every read,
 * so properties can be set in any order.
 */
using EnumUtilities;
using System.Linq;

namespace SelnoTix.Business.Configuration.Model
{
    /*
    All of the features settings are int, a setting is on when it equals DefaultSettingStatus.On.
    This is to simplify the dict.to.object mapping code.
    For example: when caller code loads _FeaturesSettings.OptimumFlDefaultOn, it will get an int, but the caller code should call _FeaturesSettings.OptimumFlDefaultOnBool

    */
    public class FeaturesSettings
    {

        /// <summary>
        /// Compares against the On value only, so a stored number that is neither On nor Off still
        /// yields false here rather than an error.
        /// </summary>
        public bool OptimumFlDefaultOnBool { get { return OptimumFlDefaultOn == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Starts as Off, so the Bool reads false until loaded configuration stores the On value.
        /// </summary>
        public int OptimumFlDefaultOn { get; set; } = (int)DefaultSettingStatus.Off;



        /// <summary>
        /// Held as an enum rather than an int, so it has no Bool companion and callers compare
        /// against SignatureSettings members directly.
        /// </summary>
        public SignatureSettings SignatureSetting { get; set; } = SignatureSettings.Off;

        public bool PerformGridMoraCheckBool { get { return PerformGridMoraCheck == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Defaults to On, so PerformGridMoraCheckBool reads true unless configuration stores a
        /// different number.
        /// </summary>
        public int PerformGridMoraCheck { get; set; } = (int)DefaultSettingStatus.On;

        public bool PerformTerrainAnalysisCheckBool { get { return PerformTerrainAnalysisCheck == (int)DefaultSettingStatus.On; } }
        public int PerformTerrainAnalysisCheck { get; set; } = (int)DefaultSettingStatus.Off;

        /// <summary>
        /// Besides its own Bool, this flag changes the fallback text of CompanyFuelAlias and
        /// ExtraFuelAlias below, because those defaults are evaluated on each read.
        /// </summary>
        public bool UseEasaFuelSchemeBool { get { return UseEasaFuelScheme == (int)DefaultSettingStatus.On; } }
        public int UseEasaFuelScheme { get; set; } = (int)DefaultSettingStatus.Off;

        public bool MelServiceEnabledBool { get { return MelServiceEnabled == (int)DefaultSettingStatus.On; } }
        public int MelServiceEnabled { get; set; } = (int)DefaultSettingStatus.Off;

        public bool RouteDatabaseLockingBool { get { return RouteDatabaseLocking == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Defaults to On, unlike most flags in this class, so RouteDatabaseLockingBool is true on
        /// a freshly constructed object.
        /// </summary>
        public int RouteDatabaseLocking { get; set; } = (int)DefaultSettingStatus.On;

        public bool LocalTimeOnBool { get { return LocalTime == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// The Bool companion is named LocalTimeOnBool rather than following the Name plus Bool
        /// pattern used elsewhere; it still reads this int.
        /// </summary>
        public int LocalTime { get; set; } = (int)DefaultSettingStatus.On;

        /// <summary>
        /// Enum setting defaulting to MiniMapTypeSettings.Default; no int or Bool pair is used for
        /// it.
        /// </summary>
        public MiniMapTypeSettings MiniMapType_v2 { get; set; } = MiniMapTypeSettings.Default;


        public bool CompanyFuelVisibleBool { get { return CompanyFuelVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Visible and editable are separate ints with no link between them, so
        /// CompanyFuelEditableBool can be true while CompanyFuelVisibleBool is false.
        /// </summary>
        public int CompanyFuelVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool CompanyFuelEditableBool { get { return CompanyFuelEditable == (int)DefaultSettingStatus.On; } }
        public int CompanyFuelEditable { get; set; } = (int)DefaultSettingStatus.On;



        /// <summary>
        /// Starts empty so CompanyFuelAlias falls back to the default label until a custom one is
        /// stored.
        /// </summary>
        private string mCompanyFuelAlias = "";
        /// <summary>
        /// Example: with UseEasaFuelScheme set to On this yields "Extra"; with any other value it
        /// yields "Company".
        /// </summary>
        private string CompanyFuelDefaultAlias => UseEasaFuelSchemeBool ? "Extra" : "Company";
        /// <summary>
        /// The setter stores the raw value, null included, and the getter decides on each read.
        /// Example: storing "Company" with the EASA scheme off reads "Company" via the default
        /// branch; switching the scheme on makes the default "Extra", so the stored "Company" now
        /// differs and is returned as a custom alias.
        /// </summary>
        public string CompanyFuelAlias { get => IsCompanyFuelAliasDefined ? mCompanyFuelAlias : CompanyFuelDefaultAlias; set => mCompanyFuelAlias = value; }
        /// <summary>
        /// Null and empty both count as undefined through IsNullOrEmpty, and text equal to the
        /// current default also counts as undefined; whitespace-only text counts as defined.
        /// </summary>
        private bool IsCompanyFuelAliasDefined { get { return !string.IsNullOrEmpty(mCompanyFuelAlias) && mCompanyFuelAlias != CompanyFuelDefaultAlias; } }





        public bool HoldingFuelVisibleBool { get { return HoldingFuelVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Holding fuel visibility defaults to Off, so HoldingFuelVisibleBool is false on a fresh
        /// object.
        /// </summary>
        public int HoldingFuelVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool HoldingFuelEditableBool { get { return HoldingFuelEditable == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Has no initializer, so it starts at 0, the int default; HoldingFuelEditableBool is true
        /// on a fresh object only if 0 equals (int)DefaultSettingStatus.On.
        /// </summary>
        public int HoldingFuelEditable { get; set; } 



        private string mHoldingFuelAlias = "";
        /// <summary>
        /// Fixed "Holding" fallback; unlike the company and extra labels it does not depend on
        /// UseEasaFuelScheme.
        /// </summary>
        private string HoldingFuelDefaultAlias => "Holding";
        /// <summary>
        /// Same read rule as CompanyFuelAlias: the stored text is returned only when it is
        /// non-empty and differs from "Holding".
        /// </summary>
        public string HoldingFuelAlias { get => IsHoldingFuelAliasDefined ? mHoldingFuelAlias : HoldingFuelDefaultAlias; set => mHoldingFuelAlias = value; }
        private bool IsHoldingFuelAliasDefined { get { return !string.IsNullOrEmpty(mHoldingFuelAlias) && mHoldingFuelAlias != HoldingFuelDefaultAlias; } }


        private string mExtraFuelAlias = "";
        /// <summary>
        /// Example: with UseEasaFuelScheme On this yields "Discretionary", otherwise "Extra". Under
        /// EASA an unset company alias therefore reads "Extra" while an unset extra alias reads
        /// "Discretionary".
        /// </summary>
        private string ExtraFuelDefaultAlias => UseEasaFuelSchemeBool ? "Discretionary" : "Extra";
        public string ExtraFuelAlias { get => IsExtraFuelAliasDefined ? mExtraFuelAlias : ExtraFuelDefaultAlias; set => mExtraFuelAlias = value; }
        /// <summary>
        /// Public, unlike the company and holding counterparts, so callers can tell whether a
        /// custom extra fuel label is in effect before reading ExtraFuelAlias.
        /// </summary>
        public bool IsExtraFuelAliasDefined { get { return !string.IsNullOrEmpty(mExtraFuelAlias) && mExtraFuelAlias != ExtraFuelDefaultAlias; } }

        public bool DisableAutomaticETOPSAddFuelBool { get { return DisableAutomaticETOPSAddFuel == (int)DefaultSettingStatus.On; } }
        public int DisableAutomaticETOPSAddFuel { get; set; } = (int)DefaultSettingStatus.Off;
        public bool ExtraFuelTimeOnBool { get { return ExtraFuelTimeOn == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Defaults to On, so ExtraFuelTimeOnBool is true unless configuration stores a different
        /// number.
        /// </summary>
        public int ExtraFuelTimeOn { get; set; } = (int)DefaultSettingStatus.On;
        public bool UseNewWebserviceBool { get { return UseNewWebservice == (int)DefaultSettingStatus.On; } }
        public int UseNewWebservice { get; set; } = (int)DefaultSettingStatus.Off;
        public bool AutomaticLoadingOfCompanyRoutesBool { get { return AutomaticLoadingOfCompanyRoutes == (int)DefaultSettingStatus.On; } }
        public int AutomaticLoadingOfCompanyRoutes { get; set; } = (int)DefaultSettingStatus.On;
        /// <summary>
        /// Plain count defaulting to 5, not an on/off flag, so it must not be compared with
        /// DefaultSettingStatus; it is stored independently of AutomaticLoadingOfCompanyRoutes.
        /// </summary>
        public int MaxNumberOfCompanyRoutes { get; set; } = 5;
        public bool AutomaticLoadingOfRouteServiceRoutesBool { get { return AutomaticLoadingOfRouteServiceRoutes == (int)DefaultSettingStatus.On; } }
        public int AutomaticLoadingOfRouteServiceRoutes { get; set; } = (int)DefaultSettingStatus.On;
        /// <summary>
        /// Plain count defaulting to 10; like the company route count it has no Bool companion and
        /// no range check in this class, so zero or negative values are stored as given.
        /// </summary>
        public int MaxNumberOfRouteServiceRoutes { get; set; } = 10;

        /// <summary>
        /// Plain count defaulting to 5, kept apart from the company and route service counts above.
        /// </summary>
        public int MaxNumberOfCustomAutoRoutesVer2 { get; set; } = 5;

        public bool CanSelectRouteDuringRouteCompareBool { get { return CanSelectRouteDuringRouteCompare == (int)DefaultSettingStatus.On; } }
        public int CanSelectRouteDuringRouteCompare { get; set; } = (int)DefaultSettingStatus.On;
        /// <summary>
        /// Free text defaulting to "RouteNumber"; this class does not check it against any column
        /// list.
        /// </summary>
        public string SelectedRouteViewColumnName { get; set; } = "RouteNumber";
        public bool ShouldAddETOPSAirportsAsAdequatesBool { get { return ShouldAddETOPSAirportsAsAdequates == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// The three adequate-airport flags for ETOPS, ADEP and DEST all default to On and are
        /// independent of each other.
        /// </summary>
        public int ShouldAddETOPSAirportsAsAdequates { get; set; } = (int)DefaultSettingStatus.On;
        public bool ShouldAddADEPAirportAsAdequateBool { get { return ShouldAddADEPAirportAsAdequate == (int)DefaultSettingStatus.On; } }
        public int ShouldAddADEPAirportAsAdequate { get; set; } = (int)DefaultSettingStatus.On;
        public bool ShouldAddDESTAirportAsAdequateBool { get { return ShouldAddDESTAirportAsAdequate == (int)DefaultSettingStatus.On; } }
        public int ShouldAddDESTAirportAsAdequate { get; set; } = (int)DefaultSettingStatus.On;
        public bool ShouldAllowFilterAdequatesBool { get { return ShouldAllowFilterAdequates == (int)DefaultSettingStatus.On; } }
        public int ShouldAllowFilterAdequates { get; set; } = (int)DefaultSettingStatus.On;
        public bool ShouldIncludeRifInAtcFplBool { get { return ShouldIncludeRifInAtcFpl == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Among the ATC flight plan inclusion flags only the RIF one defaults to On; taxi and TOW
        /// default to Off.
        /// </summary>
        public int ShouldIncludeRifInAtcFpl { get; set; } = (int)DefaultSettingStatus.On;
        public bool ShouldIncludeTaxiInAtcFplBool { get { return ShouldIncludeTaxiInAtcFpl == (int)DefaultSettingStatus.On; } }
        public int ShouldIncludeTaxiInAtcFpl { get; set; } = (int)DefaultSettingStatus.Off;
        public bool ShouldIncludeTOWInAtcFplBool { get { return ShouldIncludeTOWInAtcFpl == (int)DefaultSettingStatus.On; } }
        public int ShouldIncludeTOWInAtcFpl { get; set; } = (int)DefaultSettingStatus.Off;

        /// <summary>
        /// Enum settings with their own defaults, AllowAutoLogIn and Classic, outside the int/Bool
        /// pattern.
        /// </summary>
        public AutoLogInSettings AutoLogInSettings { get; set; } = AutoLogInSettings.AllowAutoLogIn;
        public TypeOfOperationSettings TypeOfOperation { get; set; } = TypeOfOperationSettings.Classic;

        public bool IncludeContingencyFuelInRcfHeaderBool { get { return IncludeContingencyFuelInRcfHeader == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Both contingency fuel display flags default to Off.
        /// </summary>
        public int IncludeContingencyFuelInRcfHeader { get; set; } = (int)DefaultSettingStatus.Off;
        public bool IncludeTimeForContingencyFuelBool { get { return IncludeTimeForContingencyFuel == (int)DefaultSettingStatus.On; } }
        public int IncludeTimeForContingencyFuel { get; set; } = (int)DefaultSettingStatus.Off;

        /// <summary>
        /// Numeric values defaulting to 0 with no Bool companion; the class stores them unchecked.
        /// </summary>
        public int ContingencyFuelDepDest { get; set; } = 0;
        public int ContingencyFuelDepDestIfERAEnabled { get; set; } = 0;
        public bool IsERAAirportRequiredBool { get { return IsERAAirportRequired == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// The one on/off flag in this contingency group, defaulting to On; the numeric values
        /// around it are read directly as ints.
        /// </summary>
        public int IsERAAirportRequired { get; set; } = (int)DefaultSettingStatus.On;
        public int ContingencyFuelDESTALTN { get; set; } = 0;

        public int RCFFuelDPDest { get; set; } = 0;
        public int RCFFuelDepRCFDest2 { get; set; } = 0;
        public int RCFFuelDepDest2IfERAEnabled { get; set; } = 0;
        public bool IsRCFERAAirportRequiredBool { get { return IsRCFERAAirportRequired == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Mirrors IsERAAirportRequired for the RCF group and also defaults to On; the RCF numbers
        /// beside it default to 0.
        /// </summary>
        public int IsRCFERAAirportRequired { get; set; } = (int)DefaultSettingStatus.On;
        public int RCFFuelDEST2ALTN { get; set; } = 0;



        /// <summary>
        /// Each custom flight type text starts as an empty string rather than null, so callers can
        /// read it without a null check unless something assigns null.
        /// </summary>
        public string CustomTypeOfFlightS { get; set; } = "";
        public string CustomTypeOfFlightN { get; set; } = "";
        public string CustomTypeOfFlightM { get; set; } = "";
        public string CustomTypeOfFlightG { get; set; } = "";
        public string CustomTypeOfFlightX { get; set; } = "";

        /// <summary>
        /// Stored as raw comma-separated text; this class does no splitting, trimming or
        /// validation, so that is left to whatever reads it.
        /// </summary>
        public string AvoidFIRCommaSeparated { get; set; } = "";
        public string AvoidCountryCommaSeparated { get; set; } = "";
        /// <summary>
        /// Plain int defaulting to 400, with no lower or upper bound enforced here.
        /// </summary>
        public int PPSConsoleTimeoutSecondsVer2 { get; set; } = 400;

        public bool DisableETOPS_EENT_EEXTBool { get { return DisableETOPS_EENT_EEXT == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// ETOPS entry/exit and ETP point disabling both default to Off, so both Bool companions
        /// read false on a fresh object.
        /// </summary>
        public int DisableETOPS_EENT_EEXT { get; set; } = (int)DefaultSettingStatus.Off;

        public bool DisableETPPointsBool { get { return DisableETPPoints == (int)DefaultSettingStatus.On; } }
        public int DisableETPPoints { get; set; } = (int)DefaultSettingStatus.Off;

        /// <summary>
        /// The unit chosen here decides which label SelectedFuelCheck appends to
        /// SelectedValueToFuelCheck.
        /// </summary>
        public TypeOfFuelCheckSettings TypeOfFuelCheck { get; set; } = TypeOfFuelCheckSettings.FuelCheckMinutes;
        /// <summary>
        /// Defaults to 60; together with the minutes default, SelectedFuelCheck returns "60
        /// MINUTES" for a fresh object.
        /// </summary>
        public int SelectedValueToFuelCheck { get; set; } = 60;

        /// <summary>
        /// Builds the fuel check text from the value and unit. Example: FuelCheckNM with 120 gives
        /// "120 MILES"; FuelCheckMinutes with 60 gives "60 MINUTES". Any other TypeOfFuelCheck
        /// value matches no case and returns the empty string. The number is not validated, so zero
        /// or negative values are formatted as they are.
        /// </summary>
        public string SelectedFuelCheck()
        {
            // Starting empty is what a caller gets back when the switch matches no case.
            string selectedFuelCheck = "";
            switch (TypeOfFuelCheck)
            {
                case TypeOfFuelCheckSettings.FuelCheckNM:
                    selectedFuelCheck = $"{SelectedValueToFuelCheck} MILES";
                    break;
                case TypeOfFuelCheckSettings.FuelCheckMinutes:
                    selectedFuelCheck = $"{SelectedValueToFuelCheck} MINUTES";
                    break;
            }
            return selectedFuelCheck;
        }
        public bool FuelAndSpeedBiasVisibleBool { get { return FuelAndSpeedBiasVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Fuel and speed bias visibility and editability both default to Off and are not tied to
        /// each other.
        /// </summary>
        public int FuelAndSpeedBiasVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool FuelAndSpeedBiasEditableBool { get { return FuelAndSpeedBiasEditable == (int)DefaultSettingStatus.On; } }
        public int FuelAndSpeedBiasEditable { get; set; } = (int)DefaultSettingStatus.Off;



        public bool ShouldUseMissedApproachForAlternateRoutesBool { get { return ShouldUseMissedApproachForAlternateRoutes == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// The missed approach and enroute transition flags default to Off, while
        /// ShouldAlwaysConnectApproachesToStars below defaults to On.
        /// </summary>
        public int ShouldUseMissedApproachForAlternateRoutes { get; set; } = (int)DefaultSettingStatus.Off;

        public bool AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool { get { return AllowUsingEnrouteTransitionApproachesInsteadOfSTARs == (int)DefaultSettingStatus.On; } }
        public int AllowUsingEnrouteTransitionApproachesInsteadOfSTARs { get; set; } = (int)DefaultSettingStatus.Off;

        public bool ShouldAlwaysConnectApproachesToStarsBool { get { return ShouldAlwaysConnectApproachesToStars == (int)DefaultSettingStatus.On; } }
        public int ShouldAlwaysConnectApproachesToStars { get; set; } = (int)DefaultSettingStatus.On;



        public bool IsolatedAerodromePNRVisibleBool { get { return IsolatedAerodromePNRVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// The isolated aerodrome PNR and short runway visibility flags both default to Off.
        /// </summary>
        public int IsolatedAerodromePNRVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool AirportBelowMinReqRwyLengthVisibleBool { get { return AirportBelowMinReqRwyLengthVisible == (int)DefaultSettingStatus.On; } }
        public int AirportBelowMinReqRwyLengthVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool ClimbDescendSpeedsHideBool { get { return ClimbDescendSpeedsHide == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// A hide flag, so On means hidden; the naming is the reverse of the Visible flags around
        /// it.
        /// </summary>
        public int ClimbDescendSpeedsHide { get; set; } = (int)DefaultSettingStatus.Off;

        public bool MainRouteSIDCollapsedBool { get { return MainRouteSIDCollapsed == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Main route SID and STAR sections default to expanded (Off), while the alternate route
        /// sections below default to collapsed (On).
        /// </summary>
        public int MainRouteSIDCollapsed { get; set; } = (int)DefaultSettingStatus.Off;

        public bool MainRouteSTARCollapsedBool { get { return MainRouteSTARCollapsed == (int)DefaultSettingStatus.On; } }
        public int MainRouteSTARCollapsed { get; set; } = (int)DefaultSettingStatus.Off;

        public bool AlternateRouteSIDMissedApproachCollapsedBool { get { return AlternateRouteSIDMissedApproachCollapsed == (int)DefaultSettingStatus.On; } }
        public int AlternateRouteSIDMissedApproachCollapsed { get; set; } = (int)DefaultSettingStatus.On;

        public bool AlternateRouteSTARCollapsedBool { get { return AlternateRouteSTARCollapsed == (int)DefaultSettingStatus.On; } }
        public int AlternateRouteSTARCollapsed { get; set; } = (int)DefaultSettingStatus.On;

        public bool TaxiFuelTimeVisibleBool { get { return TaxiFuelTimeVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Taxi fuel/time visibility and editability both default to On.
        /// </summary>
        public int TaxiFuelTimeVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool TaxiFuelTimeEditableBool { get { return TaxiFuelTimeEditable == (int)DefaultSettingStatus.On; } }
        public int TaxiFuelTimeEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool CommercialFlightNoVisibleBool { get { return CommercialFlightNoVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Commercial flight number and dry operating mass flags all default to Off.
        /// </summary>
        public int CommercialFlightNoVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool CommercialFlightNoEditableBool { get { return CommercialFlightNoEditable == (int)DefaultSettingStatus.On; } }
        public int CommercialFlightNoEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsDryOperatingMassVisibleBool { get { return IsDryOperatingMassVisible == (int)DefaultSettingStatus.On; } }
        public int IsDryOperatingMassVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsDryOperatingMassEditableBool { get { return IsDryOperatingMassEditable == (int)DefaultSettingStatus.On; } }
        public int IsDryOperatingMassEditable { get; set; } = (int)DefaultSettingStatus.Off;

        /// <summary>
        /// From here each CSV data file has a Visible and an Editable int pair.
        /// IsDataEditorCsvVisible and IsDataEditorCsvEditable read them by CsvFiles member, so a
        /// new CsvFiles member needs both a pair here and a case in each method, or the default
        /// branch returns false for it.
        /// </summary>
        public bool IsAcConfigCsvVisibleBool { get { return IsAcConfigCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsAcConfigCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAcConfigCsvEditableBool { get { return IsAcConfigCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsAcConfigCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAddInfoCsvVisibleBool { get { return IsAddInfoCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsAddInfoCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAddInfoCsvEditableBool { get { return IsAddInfoCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsAddInfoCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAdequateCsvVisibleBool { get { return IsAdequateCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsAdequateCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAdequateCsvEditableBool { get { return IsAdequateCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsAdequateCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAftnAddrCsvVisibleBool { get { return IsAftnAddrCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsAftnAddrCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAftnAddrCsvEditableBool { get { return IsAftnAddrCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsAftnAddrCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAptDataCsvVisibleBool { get { return IsAptDataCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsAptDataCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAptDataCsvEditableBool { get { return IsAptDataCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsAptDataCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsAutoUploadCsvVisibleBool { get { return IsAutoUploadCsvVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Auto upload CSV defaults to both hidden and not editable, unlike most of the CSV pairs
        /// above it.
        /// </summary>
        public int IsAutoUploadCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsAutoUploadCsvEditableBool { get { return IsAutoUploadCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsAutoUploadCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsCallSignCsvVisibleBool { get { return IsCallSignCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsCallSignCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsCallSignCsvEditableBool { get { return IsCallSignCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsCallSignCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsCrewCsvVisibleBool { get { return IsCrewCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsCrewCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsCrewCsvEditableBool { get { return IsCrewCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsCrewCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsEmailCsvVisibleBool { get { return IsEmailCsvVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Email, EraAlt and FuelStat CSV pairs default to Off for both visibility and editing.
        /// </summary>
        public int IsEmailCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsEmailCsvEditableBool { get { return IsEmailCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsEmailCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsEraAltCsvVisibleBool { get { return IsEraAltCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsEraAltCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsEraAltCsvEditableBool { get { return IsEraAltCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsEraAltCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsFuelCsvVisibleBool { get { return IsFuelCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsFuelCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsFuelCsvEditableBool { get { return IsFuelCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsFuelCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsFuelRulesCsvVisibleBool { get { return IsFuelRulesCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsFuelRulesCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsFuelRulesCsvEditableBool { get { return IsFuelRulesCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsFuelRulesCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsFuelStatCsvVisibleBool { get { return IsFuelStatCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsFuelStatCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsFuelStatCsvEditableBool { get { return IsFuelStatCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsFuelStatCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsMelCsvVisibleBool { get { return IsMelCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsMelCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsMelCsvEditableBool { get { return IsMelCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsMelCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsNoUploadCsvVisibleBool { get { return IsNoUploadCsvVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// NoUpload, Permit, PpsPrice and Raim CSV pairs all default to Off.
        /// </summary>
        public int IsNoUploadCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsNoUploadCsvEditableBool { get { return IsNoUploadCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsNoUploadCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsPermitCsvVisibleBool { get { return IsPermitCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsPermitCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsPermitCsvEditableBool { get { return IsPermitCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsPermitCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsPpsPriceCsvVisibleBool { get { return IsPpsPriceCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsPpsPriceCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsPpsPriceCsvEditableBool { get { return IsPpsPriceCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsPpsPriceCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsRaimCsvVisibleBool { get { return IsRaimCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsRaimCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsRaimCsvEditableBool { get { return IsRaimCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsRaimCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsRmk18CsvVisibleBool { get { return IsRmk18CsvVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Rmk18 CSV defaults to On for both flags, while the SidStarAvlb pair below defaults to
        /// Off.
        /// </summary>
        public int IsRmk18CsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsRmk18CsvEditableBool { get { return IsRmk18CsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsRmk18CsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsSidStarAvlbCsvVisibleBool { get { return IsSidStarAvlbCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsSidStarAvlbCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsSidStarAvlbCsvEditableBool { get { return IsSidStarAvlbCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsSidStarAvlbCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsStdFuelCsvVisibleBool { get { return IsStdFuelCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsStdFuelCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsStdFuelCsvEditableBool { get { return IsStdFuelCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsStdFuelCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsStdAltCsvVisibleBool { get { return IsStdAltCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsStdAltCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsStdAltCsvEditableBool { get { return IsStdAltCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsStdAltCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsStdVianotviaCsvVisibleBool { get { return IsStdVianotviaCsvVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// The Vianotvia spelling here is matched to CsvFiles.StdViaNotVia only through the switch
        /// cases in the two lookup methods.
        /// </summary>
        public int IsStdVianotviaCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsStdVianotviaCsvEditableBool { get { return IsStdVianotviaCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsStdVianotviaCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsTaxiCsvVisibleBool { get { return IsTaxiCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsTaxiCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsTaxiCsvEditableBool { get { return IsTaxiCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsTaxiCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsUserAptCsvVisibleBool { get { return IsUserAptCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsUserAptCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsUserAptCsvEditableBool { get { return IsUserAptCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsUserAptCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsUserNavCsvVisibleBool { get { return IsUserNavCsvVisible == (int)DefaultSettingStatus.On; } }
        public int IsUserNavCsvVisible { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsUserNavCsvEditableBool { get { return IsUserNavCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsUserNavCsvEditable { get; set; } = (int)DefaultSettingStatus.On;

        public bool IsIndexCsvVisibleBool { get { return IsIndexCsvVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// The Index CSV pair defaults to Off and is the last entry handled by both lookup
        /// switches.
        /// </summary>
        public int IsIndexCsvVisible { get; set; } = (int)DefaultSettingStatus.Off;

        public bool IsIndexCsvEditableBool { get { return IsIndexCsvEditable == (int)DefaultSettingStatus.On; } }
        public int IsIndexCsvEditable { get; set; } = (int)DefaultSettingStatus.Off;

        /// <summary>
        /// Resolves a CSV key to its visibility flag. The key is compared, lower-cased with the
        /// invariant culture, against each CsvFiles description, and the first match is used.
        /// Example: a key differing from a description only in letter case matches it. A null key
        /// throws NullReferenceException as soon as the predicate runs against any entry.
        /// </summary>
        public bool IsDataEditorCsvVisible(string iCsvKey)
        {
            // The value and description list is fetched again on every call; nothing is cached in
            // this class.
            var values = EnumHelper.GetAllValuesAndDescriptions(typeof(CsvFiles));
            // FirstOrDefault means that if two members shared a description, only the first one
            // listed would ever be consulted.
            var keyValueFromEnum = values.FirstOrDefault(c => c.Description.ToString().ToLowerInvariant() == iCsvKey.ToLowerInvariant());
            if (keyValueFromEnum != null)
            {
                // Casting the matched Value back to CsvFiles selects which Visible flag is
                // returned.
                switch ((CsvFiles)keyValueFromEnum.Value)
                {
                    case CsvFiles.UserNav:
                        return IsUserNavCsvVisibleBool;
                    case CsvFiles.UserApt:
                        return IsUserAptCsvVisibleBool;
                    case CsvFiles.Taxi:
                        return IsTaxiCsvVisibleBool;
                    case CsvFiles.StdViaNotVia:
                        return IsStdVianotviaCsvVisibleBool;
                    case CsvFiles.StdAlt:
                        return IsStdAltCsvVisibleBool;
                    case CsvFiles.StdFuel:
                        return IsStdFuelCsvVisibleBool;
                    case CsvFiles.SidStarAvlb:
                        return IsSidStarAvlbCsvVisibleBool;
                    case CsvFiles.Rmk18:
                        return IsRmk18CsvVisibleBool;
                    case CsvFiles.Raim:
                        return IsRaimCsvVisibleBool;
                    case CsvFiles.PPSPrice:
                        return IsPpsPriceCsvVisibleBool;
                    case CsvFiles.Permit:
                        return IsPermitCsvVisibleBool;
                    case CsvFiles.NoUpload:
                        return IsNoUploadCsvVisibleBool;
                    case CsvFiles.Mel:
                        return IsMelCsvVisibleBool;
                    case CsvFiles.FuelStat:
                        return IsFuelStatCsvVisibleBool;
                    case CsvFiles.FuelRules:
                        return IsFuelRulesCsvVisibleBool;
                    case CsvFiles.Fuel:
                        return IsFuelCsvVisibleBool;
                    case CsvFiles.EraAlt:
                        return IsEraAltCsvVisibleBool;
                    case CsvFiles.Email:
                        return IsEmailCsvVisibleBool;
                    case CsvFiles.Crew:
                        return IsCrewCsvVisibleBool;
                    case CsvFiles.Callsign:
                        return IsCallSignCsvVisibleBool;
                    case CsvFiles.AutoUpload:
                        return IsAutoUploadCsvVisibleBool;
                    case CsvFiles.AptData:
                        return IsAptDataCsvVisibleBool;
                    case CsvFiles.AftnAddr:
                        return IsAftnAddrCsvVisibleBool;
                    case CsvFiles.Adequate:
                        return IsAdequateCsvVisibleBool;
                    case CsvFiles.AddInfo:
                        return IsAddInfoCsvVisibleBool;
                    case CsvFiles.AcConfig:
                        return IsAcConfigCsvVisibleBool;
                    case CsvFiles.Index:
                        return IsIndexCsvVisibleBool;
                    // Reached for a CsvFiles member with no case here, which is then reported as
                    // not visible.
                    default:
                        return false;

                }
            }
            // An unknown key also returns false, so callers cannot tell an unrecognised key from a
            // file whose visibility is Off.
            return false;
        }

        /// <summary>
        /// Same lookup as IsDataEditorCsvVisible but returns the Editable flag. Because the pairs
        /// are independent, this can return true for a key for which IsDataEditorCsvVisible returns
        /// false.
        /// </summary>
        public bool IsDataEditorCsvEditable(string iCsvKey)
        {
            var values = EnumHelper.GetAllValuesAndDescriptions(typeof(CsvFiles));
            var keyValueFromEnum = values.FirstOrDefault(c => c.Description.ToString().ToLowerInvariant() == iCsvKey.ToLowerInvariant());
            if (keyValueFromEnum != null)
            {
                switch ((CsvFiles)keyValueFromEnum.Value)
                {
                    case CsvFiles.UserNav:
                        return IsUserNavCsvEditableBool;
                    case CsvFiles.UserApt:
                        return IsUserAptCsvEditableBool;
                    case CsvFiles.Taxi:
                        return IsTaxiCsvEditableBool;
                    case CsvFiles.StdViaNotVia:
                        return IsStdVianotviaCsvEditableBool;
                    case CsvFiles.StdAlt:
                        return IsStdAltCsvEditableBool;
                    case CsvFiles.StdFuel:
                        return IsStdFuelCsvEditableBool;
                    case CsvFiles.SidStarAvlb:
                        return IsSidStarAvlbCsvEditableBool;
                    case CsvFiles.Rmk18:
                        return IsRmk18CsvEditableBool;
                    case CsvFiles.Raim:
                        return IsRaimCsvEditableBool;
                    case CsvFiles.PPSPrice:
                        return IsPpsPriceCsvEditableBool;
                    case CsvFiles.Permit:
                        return IsPermitCsvEditableBool;
                    case CsvFiles.NoUpload:
                        return IsNoUploadCsvEditableBool;
                    case CsvFiles.Mel:
                        return IsMelCsvEditableBool;
                    case CsvFiles.FuelStat:
                        return IsFuelStatCsvEditableBool;
                    case CsvFiles.FuelRules:
                        return IsFuelRulesCsvEditableBool;
                    case CsvFiles.Fuel:
                        return IsFuelCsvEditableBool;
                    case CsvFiles.EraAlt:
                        return IsEraAltCsvEditableBool;
                    case CsvFiles.Email:
                        return IsEmailCsvEditableBool;
                    case CsvFiles.Crew:
                        return IsCrewCsvEditableBool;
                    case CsvFiles.Callsign:
                        return IsCallSignCsvEditableBool;
                    case CsvFiles.AutoUpload:
                        return IsAutoUploadCsvEditableBool;
                    case CsvFiles.AptData:
                        return IsAptDataCsvEditableBool;
                    case CsvFiles.AftnAddr:
                        return IsAftnAddrCsvEditableBool;
                    case CsvFiles.Adequate:
                        return IsAdequateCsvEditableBool;
                    case CsvFiles.AddInfo:
                        return IsAddInfoCsvEditableBool;
                    case CsvFiles.AcConfig:
                        return IsAcConfigCsvEditableBool;
                    case CsvFiles.Index:
                        return IsIndexCsvEditableBool;
                    default:
                        // A CsvFiles member without a case here is reported as not editable, even
                        // if IsDataEditorCsvVisible has a case for it.
                        return false;

                }
            }
            // An unmatched or unknown key yields false, the same result as an Editable flag set to
            // Off.
            return false;
        }

        public bool URFMilitaryIdVisibleBool { get { return URFMilitaryIdVisible == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// URF military id and id flags all default to Off and are independent pairs.
        /// </summary>
        public int URFMilitaryIdVisible { get; set; } = (int)DefaultSettingStatus.Off;
        public bool URFMilitaryIdEditableBool { get { return URFMilitaryIdEditable == (int)DefaultSettingStatus.On; } }
        public int URFMilitaryIdEditable { get; set; } = (int)DefaultSettingStatus.Off;
        public bool URFIdVisibleBool { get { return URFIdVisible == (int)DefaultSettingStatus.On; } }
        public int URFIdVisible { get; set; } = (int)DefaultSettingStatus.Off;
        public bool URFIdEditableBool { get { return URFIdEditable == (int)DefaultSettingStatus.On; } }
        public int URFIdEditable { get; set; } = (int)DefaultSettingStatus.Off;
        /// <summary>
        /// Free text defaulting to empty; this class does not tie it to URFIdVisible or
        /// URFIdEditable.
        /// </summary>
        public string URFIdFieldName { get; set; } = "";

        public bool EnableAutomaticRouteCompareCalculationsBool { get { return EnableAutomaticRouteCompareCalculations == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Automatic route compare calculation defaults to On, while saving SID and STAR idents to
        /// the route database defaults to Off.
        /// </summary>
        public int EnableAutomaticRouteCompareCalculations { get; set; } = (int)DefaultSettingStatus.On;
        public bool SaveSIDIdentInRouteDatabaseBool { get { return SaveSIDIdentInRouteDatabase == (int)DefaultSettingStatus.On; } }
        public int SaveSIDIdentInRouteDatabase { get; set; } = (int)DefaultSettingStatus.Off;
        public bool SaveSTARIdentInRouteDatabaseBool { get { return SaveSTARIdentInRouteDatabase == (int)DefaultSettingStatus.On; } }
        /// <summary>
        /// Separate from the SID flag above, so STAR idents can be saved without SID idents or the
        /// other way round.
        /// </summary>
        public int SaveSTARIdentInRouteDatabase { get; set; } = (int)DefaultSettingStatus.Off;


    }
}
