namespace SelnoTix.Domain.Airport {
    /// <summary>
    ///   The strings of Resources.resx (user-airport file and weather messages).
    /// </summary>
    internal class Resources {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SelnoTix.Domain.Airport.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static string ERR_USER_AIRPORT_FILE_INVALID => ResourceManager.GetString("ERR_USER_AIRPORT_FILE_INVALID");
        internal static string ERR_USER_AIRPORT_FILE_NOT_FOUND => ResourceManager.GetString("ERR_USER_AIRPORT_FILE_NOT_FOUND");
        internal static string INFO_WX_DATA_COULD_NOT_BE_DOWNLAODED => ResourceManager.GetString("INFO_WX_DATA_COULD_NOT_BE_DOWNLAODED");
        internal static string WARN_ERROR_FETCHING_WX_DATA => ResourceManager.GetString("WARN_ERROR_FETCHING_WX_DATA");
    }
}
