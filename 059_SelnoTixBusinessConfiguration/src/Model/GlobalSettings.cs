/*
 * Defines enumerations for configuration choices: log-in and signature modes, map styles,
 * fuel-check modes, FMS provider kinds, CSV file names, and the token codes that StamDataSettings
 * looks for in its FPLVer string. Description attributes attach readable text to some members;
 * members without one have only their name. Several enums declare alias members that share a value
 * with an earlier member, so such values compare equal whichever name produced them.
 */
using System.ComponentModel;

namespace SelnoTix.Business.Configuration.Model
{

    /// <summary>
    /// Values follow position, from AllowAutoLogIn 0 to None 5; Disabled is an alias with value 1.
    /// </summary>
    public enum AutoLogInSettings
    {
        [Description("Allow Auto Login")]
        AllowAutoLogIn,

        [Description("No Auto Login")]
        NoAutoLogIn,

        [Description("After First Login")]
        AfterFirstLogIn,
        Fastfuel, ASSelect, None,
        /// <summary>
        /// Because of this alias, ToString on value 1 may give either NoAutoLogIn or Disabled, so
        /// code that compares names rather than values can see a different name.
        /// </summary>
        Disabled = NoAutoLogIn,
    }

    /// <summary>
    /// Each member's Description holds a .csv file name. Implicit values run from 0 for AcConfig to
    /// 26 for Index, so inserting a member shifts every later value.
    /// </summary>
    public enum CsvFiles
    {

        [Description("acconfig.csv")]
        AcConfig,

        [Description("stdfuel.csv")]
        StdFuel,

        [Description("stdalt.csv")]
        StdAlt,

        [Description("fuel.csv")]
        Fuel,

        [Description("rmk18.csv")]
        Rmk18,

        [Description("aftnaddr.csv")]
        AftnAddr,

        [Description("aptdata.csv")]
        AptData,

        [Description("crew.csv")]
        Crew,

        [Description("addinfo.csv")]
        AddInfo,

        [Description("callsign.csv")]
        Callsign,

        [Description("noupload.csv")]
        NoUpload,

        [Description("userapt.csv")]
        UserApt,

        [Description("usernav.csv")]
        UserNav,

        [Description("ppsprice.csv")]
        PPSPrice,

        [Description("taxi.csv")]
        Taxi,

        [Description("stdvianotvia.csv")]
        StdViaNotVia,

        [Description("sidstaravlb.csv")]
        SidStarAvlb,

        [Description("raim.csv")]
        Raim,

        [Description("permit.csv")]
        Permit,

        [Description("mel.csv")]
        Mel,

        [Description("fuelstat.csv")]
        FuelStat,

        [Description("fuelrules.csv")]
        FuelRules,

        [Description("eraalt.csv")]
        EraAlt,

        [Description("email.csv")]
        Email,

        [Description("autoupload.csv")]
        AutoUpload,

        [Description("adequate.csv")]
        Adequate,

        [Description("index.csv")]
        Index
    }
    public enum SignatureSettings
    {
        [Description("Off")]
        Off,

        [Description("Auto On")]
        Automatic,

        [Description("Prompt for options")]
        Manual,
        Callsign, Registration, BlankSignature,
        /// <summary>
        /// Values are Off 0, Automatic 1, Manual 2, Callsign 3, Registration 4 and BlankSignature
        /// 5; Disabled and Hide are aliases of Off, and Required is an alias of Automatic.
        /// </summary>
        Disabled = Off,
        Hide = Off,
        Required = Automatic,
    }

    public enum MiniMapTypeSettings
    {
        [Description("FIR")]
        Fir,

        [Description("Default with FIR")]
        DefaultFIR,

        [Description("Default")]
        Default,

        [Description("Territories with FIR")]
        TerritoriesFIR,

        [Description("Territories")]
        Territories,

        /// <summary>
        /// The Descriptions here say Regional while the members are named Outdoors, so the
        /// Description text and ToString give different words.
        /// </summary>
        [Description("Regional with FIR")]
        OutdoorsFir,

        [Description("Regional")]
        Outdoors,

        [Description("Satellite with FIR")]
        SatelliteFir,

        [Description("Satellite")]
        Satellite,

        [Description("Streets with FIR")]
        StreetsFir,

        [Description("Streets")]
        Streets,
        /// <summary>
        /// These members have no Description attribute.
        /// </summary>
        SelnoTixDefaultV2_unicode, SelnoTixDefaultV2_ascii, SelnoTixSimplifiedV2_unicode, SelnoTixSimplifiedV2_ascii, SelnoTixDetailedV2_unicode, SelnoTixDetailedV2_ascii, SelnoTixOceanicV2_unicode, SelnoTixOceanicV2_ascii, DegreesV2, None
    }

    /// <summary>
    /// Member names double as FPLVer tokens through ToString in StamDataSettings; the exceptions
    /// are MinusPRFX, SecondALT and TwoStandardALTs, which CodeReplacements respells. Implicit
    /// values run from OLD 0 to NJAR 58, so the explicit values from 59 onward continue with no
    /// gap.
    /// </summary>
    public enum StamDataFplVerCodes
    {
        OLD,
        MinusPRFX,
        SecondALT,
        TwoStandardALTs,
        ARINC,
        DEAF,
        DYNC,
        DYNA,
        DYNB,
        EET,
        EUR,
        FXFL,
        GDC,
        IATA,
        ITX,
        KLBS,
        LEGT,
        N1L,
        N3L,
        NAI,
        NF,
        NHL,
        NHL2,
        NOCCD,
        NOLI,
        NONAV,
        NSH,
        OH2,
        OPTFL,
        PAC,
        PDA,
        PDC,
        PDL,
        PDQ,
        PDR,
        R2L,
        RCFNAV,
        RVSM,
        SADQ,
        SATCOMD,
        SITA,
        SSLS,
        TBN,
        TCD,
        TON,
        UNIV,
        XTT,
        CALVELIA,
        ERA,
        FILEAS,
        TESTCFMU,
        LIVECFMU,
        LSS,
        FSS,
        SSA,
        OPTRT,
        RTA,
        CALT,
        NJAR,
        /// <summary>
        /// Adding a member above this line pushes NJAR to 59, the same value as
        /// ChangeNominatedFuel. ToString on a shared value may then return either name, which
        /// changes the token that is searched for.
        /// </summary>
        ChangeNominatedFuel = 59,
        StamDataEnableEETCheck = 60,
        StamDataEnableRVSMCheck = 61,
        StamDataShowWarningForMissingFplCrew = 62,
        StamDataUsePerfSpec9 = 63,
        StamDataUsePerfSpecX = 64,
    }

    public enum TypeOfFuelCheckSettings
    {
        [Description("Disabled")]
        DisabledFuelCheck,

        [Description("NM")]
        FuelCheckNM,

        [Description("Minutes")]
        FuelCheckMinutes,
        /// <summary>
        /// Unlike the first three members, these have no Description attribute.
        /// </summary>
        Optional, Mandatory, None
    }

    /// <summary>
    /// These names match the ARINC, GDC, SATCOMD, SITA and UNIV codes. StamDataSettings searches
    /// FPLVer for them with substring tests, so renaming a member changes what is found.
    /// </summary>
    public enum FMSProviderType
    {
        ARINC,
        GDC,
        SATCOMD,
        SITA,
        UNIV
    }
}
