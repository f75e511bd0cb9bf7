using System.ComponentModel;

namespace SelnoTix.Business.Configuration.Model
{
    /// <summary>
    /// Type of operation enum, options as in selnotix.classic.settings
    /// </summary>
    public enum TypeOfOperationSettings
    {
        /// <summary>
        /// Default fuel
        /// </summary>
        [Description("Default fuel")]
        Classic,

        /// <summary>
        /// Fuel type 1
        /// </summary>
        [Description("Fuel type 1")]
        FaaBasic,

        /// <summary>
        /// Fuel type 2
        /// </summary>
        [Description("Fuel type 2")]
        FaaVariant1,
        CommercialOperation, DeadHeadFlight, Nothing,
        // The fuel rule is set for the user and not chosen (FlightPlanning's fuel page).
        AUTOMATED
    }

    /// <summary>
    /// Type of route upload, options as in selnotix.webapiclient.settings
    /// </summary>
    public enum TypeOfRouteUploadSettings
    {
        /// <summary>
        /// Valid route
        /// </summary>
        [Description("Valid route")]
        ValidRoute,
        /// <summary>
        /// Non valid route
        /// </summary>
        [Description("Non valid route")]
        NonValidRoute,
        /// <summary>
        /// First valid route
        /// </summary>
        [Description("First valid route")]
        FirstValidRoute,
        AllRoutes = 3,
        ValidRoutesAndValidCustomRoutes = 4,
        OnlyValidAtcRoutesAllowed = 5,
    }

    /// <summary>
    /// Type of recipient settings, options as in selnotix.webapiclient.settings
    /// </summary>
    public enum TypeOfUploadFilterSettings
    {
        /// <summary>
        /// None
        /// </summary>
        [Description("None")]
        None,
        /// <summary>
        /// Include
        /// </summary>
        [Description("Include (autoUpload)")]
        Include,

        /// <summary>
        /// Exclude
        /// </summary>
        [Description("Exclude (noUpload)")]
        Exclude,
        NoUploads = Exclude,
        OnlyAutoUploads = Include,
    }

    /// <summary>
    /// Type of use route from settings, options as in selnotix.webapiclient.settings
    /// </summary>
    public enum TypeOfUseRouteFromSettings
    {
        /// <summary>
        /// Company
        /// </summary>
        [Description("Company")]
        Company,
        /// <summary>
        /// Dynamic if no company
        /// </summary>
        [Description("Dynamic if no Company")]
        DynamicIfNoCompany,
        /// <summary>
        /// Dynamic and Company
        /// </summary>
        [Description("Dynamic and Company")]
        DynamicAndCompany,
        CompanyRouteAndOTS = 3,
        Fpl = 4,
    }
}
