namespace SelnoTix.Controller.RouteDataController.Resources {
    /// <summary>
    ///   A strongly-typed resource class for the texts in TextResources.resx.
    /// </summary>
    public class TextResources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal TextResources() {
        }

        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("SelnoTix.Controller.RouteDataController.Resources.TextResources", typeof(TextResources).Assembly);
                }
                return resourceMan;
            }
        }

        public static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        public static string ERROR_IFR_FLIGHT_WITH_VFR_ROUTE_PART {
            get { return ResourceManager.GetString("ERROR_IFR_FLIGHT_WITH_VFR_ROUTE_PART", resourceCulture); }
        }

        public static string ERROR_VFR_FLIGHT_WITH_IFR_ROUTE_PART {
            get { return ResourceManager.GetString("ERROR_VFR_FLIGHT_WITH_IFR_ROUTE_PART", resourceCulture); }
        }

        public static string AutoRouteFetcher_RouteServiceResponse_ZeroRoutes {
            get { return ResourceManager.GetString("AutoRouteFetcher_RouteServiceResponse_ZeroRoutes", resourceCulture); }
        }
    }
}
