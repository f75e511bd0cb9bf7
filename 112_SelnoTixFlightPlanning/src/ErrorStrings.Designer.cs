namespace SelnoTix.FlightPlanning
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public class ErrorStrings
    {
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal ErrorStrings()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new global::System.Resources.ResourceManager("SelnoTix.FlightPlanning.ErrorStrings", typeof(ErrorStrings).Assembly);
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        public static string ERROR_INVALID_STAY_FUEL_STRING
        {
            get { return ResourceManager.GetString("ERROR_INVALID_STAY_FUEL_STRING", resourceCulture); }
        }

        public static string ERROR_INVALID_TIME_STRING
        {
            get { return ResourceManager.GetString("ERROR_INVALID_TIME_STRING", resourceCulture); }
        }

        public static string ERROR_INVALID_TIME_STRING_WRAPPED
        {
            get { return ResourceManager.GetString("ERROR_INVALID_TIME_STRING_WRAPPED", resourceCulture); }
        }

        public static string INFO_CREATED_CREW_USER_FILE
        {
            get { return ResourceManager.GetString("INFO_CREATED_CREW_USER_FILE", resourceCulture); }
        }

        public static string WARN_ATC_GENERATION_FAILURE
        {
            get { return ResourceManager.GetString("WARN_ATC_GENERATION_FAILURE", resourceCulture); }
        }

        public static string WARN_COULD_NOT_LOCATE_CREW_DATA
        {
            get { return ResourceManager.GetString("WARN_COULD_NOT_LOCATE_CREW_DATA", resourceCulture); }
        }

        public static string WARN_INVALID_CREW_FILE
        {
            get { return ResourceManager.GetString("WARN_INVALID_CREW_FILE", resourceCulture); }
        }

        public static string WARN_OPEN_DRAFTFLIGHT_FAILURE
        {
            get { return ResourceManager.GetString("WARN_OPEN_DRAFTFLIGHT_FAILURE", resourceCulture); }
        }

        public static string WARN_PDF_FLIGHTLOG_FAILURE
        {
            get { return ResourceManager.GetString("WARN_PDF_FLIGHTLOG_FAILURE", resourceCulture); }
        }

        public static string WARN_SAVE_ARINC633_FLIGHTPLAN_FAILURE
        {
            get { return ResourceManager.GetString("WARN_SAVE_ARINC633_FLIGHTPLAN_FAILURE", resourceCulture); }
        }

        public static string WARN_SAVE_DRAFTFLIGHT_FAILURE
        {
            get { return ResourceManager.GetString("WARN_SAVE_DRAFTFLIGHT_FAILURE", resourceCulture); }
        }

        public static string WARN_SHARE_DRAFTFLIGHT_FAILURE
        {
            get { return ResourceManager.GetString("WARN_SHARE_DRAFTFLIGHT_FAILURE", resourceCulture); }
        }

        public static string WARN_STAY_TIME_GREATER_THAN_TOTAL_EET
        {
            get { return ResourceManager.GetString("WARN_STAY_TIME_GREATER_THAN_TOTAL_EET", resourceCulture); }
        }

        public static string WARNING_FUEL_GRAPH_DRAWING
        {
            get { return ResourceManager.GetString("WARNING_FUEL_GRAPH_DRAWING", resourceCulture); }
        }
    }
}
