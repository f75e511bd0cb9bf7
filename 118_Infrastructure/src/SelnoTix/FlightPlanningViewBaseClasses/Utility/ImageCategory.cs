namespace SelnoTix.FlightPlanningViewBaseClasses.Utility
{
    /// <summary>
    /// Each image category maps to a resource folder, as the folder paths in the comments below
    /// show.
    /// </summary>
    public enum ImageCategory
    {
        /// <summary>
        /// Images directly in the Images folder.
        /// </summary>
        Default,

        /// <summary>
        /// Generell image size og type. Typisk BackGround, bilder
        /// </summary>
        GeneralImage,

        /// <summary>
        /// Bilde til bruk i ribbin
        /// </summary>
        RibbonImage,

        /// <summary>
        /// Bilde til bruk i mainn meny
        /// </summary>
        MainMenuImage,

        /// <summary>
        /// Bilde til bruk som Special Ruk Warning i guiden. Path: FlightPlanningView/Resources/Pictures/GuideWarning/<![CDATA[<name>]]>.png
        /// </summary>
        GuideWarningImage,

        /// <summary>
        /// Bilde til bruk som Special Ruk Error i guiden. Path: FlightPlanningView/Resources/Pictures/GuideError/<![CDATA[<name>]]>.png
        /// </summary>
        GuideErrorImage,

        /// <summary>
        /// Bilde til bruk som Special Unfilled Input. Path: FlightPlanningView/Resources/Pictures/GuideUnfilled/<![CDATA[<name>]]>.png
        /// </summary>
        GuideUnfilledImage,

        /// <summary>
        /// Bilde til bruk som Special Validated Input. Path: FlightPlanningView/Resources/Pictures/GuideValidated/<![CDATA[<name>]]>.png
        /// </summary>
        GuideValidatedImage,

        /// <summary>
        /// Bilde til bruk for proprary airport picture. (shared Between Primary and Homebase). path: FlightPlanningView/Resources/Picures/AirportSelector/<![CDATA[<name>]]>.png
        /// </summary>
        AirportSelectorImage,

        /// <summary>
        /// Bilde til bruk i Flow menyen. path: FlightPlanningView/Resources/Pictures/FlowIcons/<![CDATA[<name>]]>.png
        /// </summary>
        FlowIcons,

        /// <summary>
        /// Bilde til bruk i validation. path: FlightPlanningView/Resources/Pictures/Validation/<![CDATA[<name>]]>.png
        /// </summary>
        Validation,

        /// <summary>
        /// Bilde til bruk i Mapp, hvor bilde kommer fra en database. Path: FlightPlanningView/Resources/Pictures/Map/<![CDATA[<name>]]>.png
        /// </summary>
        Map,

        /// <summary>
        /// Path: FlightPlanningView/Resources/Pictures/InfoErrorWarning/<![CDATA[<name>]]>.png
        /// </summary>
        InfoErrorWarning,

        /// <summary>
        /// Path: FlightPlanningView/Resources/Pictures/FlightList/<![CDATA[<name>]]>.png
        /// </summary>
        FlightList,

        /// <summary>
        /// The ribbon images under the name the modules use.
        /// </summary>
        Ribbon = RibbonImage,

        /// <summary>
        /// Launch buttons of modules on the ribbon.
        /// </summary>
        ModuleTaskLaunch = RibbonImage,

        MapToolbar = RibbonImage,
        Color = RibbonImage,
        General = Default,
        ToolbarIcon = RibbonImage,
        NavigationAids = Map,
        // Names ICAOFlightPlanningLite uses: its ribbon launch logo and the validation result icons.
        Logo24x24 = RibbonImage,
        ValidationImages = Validation,
        // The flight list's ribbon and grid icons.
        ColoredBitmap24x24 = RibbonImage,
        // The airport picker's weather and airport-of-entry icons.
        LARGE_DAY_ICONS = AirportSelectorImage,
        // FlightPlanning's route grid for its airport icons.
        Airport = AirportSelectorImage,
        // FlightAgenda's ribbon launch image.
        XLarge32 = RibbonImage,
        // The error, info and warning icons of FlightPlanning's warning dialog.
        ApplicationImages = InfoErrorWarning,
        // FlightPlanning's guide step colours (red error, amber warning, grey unfilled, blue validated).
        RedImage = GuideErrorImage,
        AmberImage = GuideWarningImage,
        GreyscaleImage = GuideUnfilledImage,
        BlueImage = GuideValidatedImage,
        // FlightPlanning's draft status icons (the Images folder itself) and its route map's symbols.
        ApplicationGraphics = Default,
        MapIcon = Map,
        Route = Map,
        RouteView = Map,
        // EtopsAreaManager's launch button and its ribbon buttons.
        Toolbar = RibbonImage,
        PngLarge = RibbonImage
    }
}
