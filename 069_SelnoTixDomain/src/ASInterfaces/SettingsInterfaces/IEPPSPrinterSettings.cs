/*
 * Declares get-only page geometry for two printed outputs: the flightlog, in portrait and
 * landscape, and the price offer. Each layout has the same four ints: width in characters, length
 * in lines, font size and left margin. The same code also declares the PPSPrograms and PPSDataType
 * enums that IDomainSettings and IUserSettings take to pick directories.
 */
namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// IEPPSPrinterSettings
    /// -------------------
    /// Default settings related to PPS Console printer.
    /// </summary>
    public interface IEPPSPrinterSettings
    {
        int FlightlogPrinterPortraitPageWidthCharacters { get; }
        int FlightlogPrinterPortraitPageLengthLines { get; }
        int FlightlogPrinterPortraitFontSize { get; }
        int FlightlogPrinterPortraitLeftMargin { get; }

        int FlightlogPrinterLandscapePageWidthCharacters { get; }
        int FlightlogPrinterLandscapePageLengthLines { get; }
        int FlightlogPrinterLandscapeFontSize { get; }
        int FlightlogPrinterLandscapeLeftMargin { get; }

        int PriceOfferPrinterPageWidthCharacters { get; }
        int PriceOfferPrinterPageLengthLines { get; }
        int PriceOfferPrinterFontSize { get; }
        int PriceOfferPrinterLeftMargin { get; }
    }

    /// <summary>
    /// Values follow declaration order from PPSConsole at 0 to PPS at 10; GetProgramFilesDir takes
    /// one of them.
    /// </summary>
    public enum PPSPrograms
    {
        PPSConsole,
        PPS8,
        SettingsManager,
        MigrationTool,
        System,
        Wizards,
        PPSDefaultConfig,
        AutoDispatch,
        ValmeTo,
        CBPlanning,
        PPS,
    }

    /// <summary>
    /// NDBData = 25 matches its place after CUSTOMNAV at 24, and ROUTE through CompanyData continue
    /// at 26 to 29. Adding a member anywhere above NDBData would make CUSTOMNAV 25 as well. Default
    /// is 11, and it is the default argument of GetUserDataDir.
    /// </summary>
    public enum PPSDataType
    {
        Assets,
        Configuration,
        Signatures,
        Logo,
        Flight,
        GIS,
        System,
        Archive,
        Log,
        Perspectives,
        Manuals,
        Default,
        PPS,
        Nav,
        Xml,
        AirportData,
        FlightPlanDataset,
        CompanyRouteDataset,
        FuelStatistics,
        EmailTemplates,
        ASNotepad,
        CREW,
        UserCodes,
        SelnoTixDirs,
        CUSTOMNAV,
        NDBData = 25,
        ROUTE,
        ASPermitConfig,
        // the shared folders that the shell checks per account
        Users,
        CompanyData,
    }
}
