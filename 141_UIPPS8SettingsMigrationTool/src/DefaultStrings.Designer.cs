namespace UI.PPS8SettingsMigrationTool {
    /// <summary>
    ///   A strongly-typed resource class for the wizard pages' default texts (DefaultStrings.resx).
    /// </summary>
    internal class DefaultStrings {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("UI.PPS8SettingsMigrationTool.DefaultStrings", typeof(DefaultStrings).Assembly);
                }
                return resourceMan;
            }
        }

        internal static string EXIT_PAGE_DEFAULT_DESCRIPTION {
            get {
                return ResourceManager.GetString("EXIT_PAGE_DEFAULT_DESCRIPTION", resourceCulture);
            }
        }

        internal static string EXIT_PAGE_DEFAULT_HEADER {
            get {
                return ResourceManager.GetString("EXIT_PAGE_DEFAULT_HEADER", resourceCulture);
            }
        }

        internal static string EXIT_PAGE_DEFAULT_STEPNAME {
            get {
                return ResourceManager.GetString("EXIT_PAGE_DEFAULT_STEPNAME", resourceCulture);
            }
        }

        internal static string PREPARATION_PAGE_DEFAULT_DESCRIPTION {
            get {
                return ResourceManager.GetString("PREPARATION_PAGE_DEFAULT_DESCRIPTION", resourceCulture);
            }
        }

        internal static string PREPARATION_PAGE_DEFAULT_HEADER {
            get {
                return ResourceManager.GetString("PREPARATION_PAGE_DEFAULT_HEADER", resourceCulture);
            }
        }

        internal static string PREPARATION_PAGE_DEFAULT_STEPNAME {
            get {
                return ResourceManager.GetString("PREPARATION_PAGE_DEFAULT_STEPNAME", resourceCulture);
            }
        }

        internal static string WELCOME_PAGE_DEFAULT_DESCRIPTION {
            get {
                return ResourceManager.GetString("WELCOME_PAGE_DEFAULT_DESCRIPTION", resourceCulture);
            }
        }

        internal static string WELCOME_PAGE_DEFAULT_HEADER {
            get {
                return ResourceManager.GetString("WELCOME_PAGE_DEFAULT_HEADER", resourceCulture);
            }
        }

        internal static string WELCOME_PAGE_DEFAULT_STEPNAME {
            get {
                return ResourceManager.GetString("WELCOME_PAGE_DEFAULT_STEPNAME", resourceCulture);
            }
        }
    }
}
