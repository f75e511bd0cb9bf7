namespace SelnoTix.Domain.ASRoute.FlightRouteController.Resources {
    /// <summary>
    ///   A strongly-typed resource class for the route texts in FlightRouteControllerTextResources.resx.
    /// </summary>
    public class FlightRouteControllerTextResources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal FlightRouteControllerTextResources() {
        }

        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SelnoTix.Domain.ASRoute.FlightRouteController.Resources.FlightRouteControllerTextResources", typeof(FlightRouteControllerTextResources).Assembly);
                }
                return resourceMan;
            }
        }

        public static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        public static string DCTString {
            get { return ResourceManager.GetString("DCTString", resourceCulture); }
        }

        public static string IFRString {
            get { return ResourceManager.GetString("IFRString", resourceCulture); }
        }
    }
}
