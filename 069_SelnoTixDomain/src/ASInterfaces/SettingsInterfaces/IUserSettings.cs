/*
 * Declares the per-user view that IDomainSettings.SettingsInstance returns. It covers the user's
 * directories and license, fuel prices as ASMoney, SID/STAR distances as ASLength, and many flags
 * for routing, alternates and journeylog output. All members are get-only except
 * ShouldInformRWANotAvailForAircraft, so callers read these values here but cannot change them
 * through this interface. CorporateSettings and ShouldCheckIfFlightsWereDownloadedBeforeUpload
 * also appear on IDomainSettings, and AvoidFIR appears there as a method that takes a user.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASIoUtility;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    public interface IUserSettings
    {
        ASDirectory GetTempDataDir();
        ASDirectory GetPDFFilesDir();
        /// <summary>
        /// dataType defaults to PPSDataType.Default (value 11), so GetUserDataDir() with no
        /// argument asks for that type.
        /// </summary>
        ASDirectory GetUserDataDir(PPSDataType dataType = PPSDataType.Default);
        ASDirectory GetUserFriendlyOutputDir();
        IUserLicense UserLicense { get; }

        // Settings for the Cost Assessment Module
        ASMoney JetFuelPrice { get; }
        ASMoney AvGasPrice { get; }

        // Route database settings
        bool ShouldCheckIfFlightsWereDownloadedBeforeUpload { get; }

        // Settings for the used files
        bool AllowCargoOffload { get; }

        // Settings for the flight log and messages
        bool IsOPTFL { get; }
        bool IsCALVELIA { get; }
        bool IncludeEETInRemarks { get; }
        bool IsERA { get; }
        bool IsITX { get; }

        // Settings for routing
        bool UseFILEAS { get; }
        /// <summary>
        /// UseTESTCFMU and UseLIVECFMU are separate booleans, so nothing in the type stops both
        /// from being true; the same holds for UseDYNA, UseDYNB and UseDYNC.
        /// </summary>
        bool UseTESTCFMU { get; }
        bool UseLIVECFMU { get; }
        bool UseDYNA { get; }
        bool UseDYNB { get; }
        bool UseDYNC { get; }

        // FIRs to try to avoid follow
        string AvoidFIR { get; }

        // Defaults for displaying currency like miles or usd
        bool UseEuroAsDefaultCurrency { get; }

        // SID/STAR settings
        ASLength DefaultSIDDistance { get; }
        ASLength DefaultSTARDistance { get; }
        /// <summary>
        /// UseLongestSIDSTAR and UseFullSIDSTAR are independent flags, and the type allows both to
        /// be true at once.
        /// </summary>
        bool UseLongestSIDSTAR { get; }
        bool UseFullSIDSTAR { get; }

        // Settings for airport identifiers
        bool UseIATAAirportIdentifiers { get; }

        // Settings for alternate airport usage and output
        bool ShouldAlternate2BeUsedAsInfoOnly { get; }

        /// <summary>
        /// This is the only int in the interface; every other flag is a bool.
        /// </summary>
        int GroundTimeMinutes { get; }
        bool UseOPTRT { get; }
        bool IncludeSIDSTARInATC { get; }
        bool RouteToAlternate { get; }
        bool ShouldPrintAdequatesOnCharts { get; }

        // Journeylog settings
        bool CompulsaryAlternate { get; }
        /// <summary>
        /// These are independent booleans, and several are phrased as DoNot options, so read each
        /// flag by its own name rather than assuming true means show.
        /// </summary>
        bool JAROps { get; }
        bool UseEnRouteAlternate { get; }
        bool Use2StandardALTs { get; }
        bool GainLossValuesInEUR { get; }
        bool MinusPrefix { get; }
        bool SecondALT { get; }
        bool ShouldPrintATCFlightplan { get; }
        bool DisableAdditionalFuel { get; }
        bool UseFixedFlightlevel { get; }
        /// <summary>
        /// ShowFuelValuesInThousandsOfPounds and ShowFuelValuesInTonnes further down are separate
        /// flags, so the type allows both to be true together.
        /// </summary>
        bool ShowFuelValuesInThousandsOfPounds { get; }
        bool ShowFuelLegInTonnes { get; }
        bool DoNotPrintFirstLine { get; }
        bool UseThreeLinesForNavLog { get; }
        bool DoNotShowAdditionalInfoOnATCFlightplan { get; }
        bool DoNotShowFrequencyShowAirportElevation { get; }
        bool DoNotShowHorisontalLines { get; }
        bool DoNotShowTwoHorisontalLines { get; }
        bool DoNotShowClimbCruiseDescentOnFlightlog { get; }
        bool DoNotPrintLinesOnFlightlog { get; }
        bool DoNotPrintNavLog { get; }
        bool PerformNewWindShearFactorCalculation { get; }
        bool UseOpeningHoursPlus2OnEtops { get; }
        bool PrintEmergencyAirports { get; }
        bool PrintLatLonList { get; }
        bool PrintAdequateList { get; }
        bool PrintDiversionRoutings { get; }
        bool ShouldRasterSecondLine { get; }
        bool PrintRCFNavLog { get; }
        bool PrintRVSMCheck { get; }
        bool UseAdequateAirportsFromOwnFile { get; }
        bool SSLS { get; }
        bool UsePaxTBNOnATCFlightplan { get; }
        bool PrintTOCAndTODOnFlightlog { get; }
        bool ShowFuelValuesInTonnes { get; }
        bool ExtraFuelSetting { get; }

        /// <summary>
        /// The only member here with a setter.
        /// </summary>
        bool ShouldInformRWANotAvailForAircraft { get; set; }

        /// <summary>
        /// Has the same type as IDomainSettings.CorporateSettings; whether both return one object
        /// is left to the implementation.
        /// </summary>
        ICorporateSettings CorporateSettings { get; }

        /// <summary>
        /// A property despite its Get prefix; it returns a List, so callers receive a mutable
        /// collection.
        /// </summary>
        List<IEFMSProvider> GetFMSProviders { get; }

    }
}
