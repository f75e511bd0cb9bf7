/*
 * Serves the hover texts of the flight data labels from an embedded resource table. Each static
 * property reads one key through a shared ResourceManager, which is created on first use, using
 * the culture held in Culture. Setting Culture therefore changes the text returned by every
 * property read afterwards.
 */
namespace SelnoTix.FlightPlanning {
    /// <summary>
    /// The hover texts of the flight data labels (HoverStrings.resx), in the form of the part's other resource classes.
    /// </summary>
    public class HoverStrings {
        
        /// <summary>
        /// Stays null until ResourceManager is first read, and is reused after that.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        
        /// <summary>
        /// While this is null, GetString looks texts up in the current UI culture of the calling
        /// thread.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        internal HoverStrings() {
        }
        
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    // The base name must match the embedded resource's manifest name in this
                    // class's assembly, or every lookup will fail.
                    resourceMan = new global::System.Resources.ResourceManager("SelnoTix.FlightPlanning.HoverStrings", typeof(HoverStrings).Assembly);
                }
                return resourceMan;
            }
        }
        
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                // This is static, so one assignment applies to every caller of these properties.
                resourceCulture = value;
            }
        }

        public static string FieldIsLockedDueToFlightDispatchedLabelHoverText {
            get {
                // The key is the same as the property name. GetString returns null if the key is
                // found neither in the culture's resources nor in the fallback resources.
                return ResourceManager.GetString("FieldIsLockedDueToFlightDispatchedLabelHoverText", resourceCulture);
            }
        }

        public static string FieldIsLockedLabelHoverTextCreateCopyHint {
            get {
                return ResourceManager.GetString("FieldIsLockedLabelHoverTextCreateCopyHint", resourceCulture);
            }
        }

        public static string FlightViewModel_ADEPLabelContent_Hover {
            get {
                return ResourceManager.GetString("FlightViewModel_ADEPLabelContent_Hover", resourceCulture);
            }
        }

        public static string FlightViewModel_DESTLabelContent_Hover {
            get {
                return ResourceManager.GetString("FlightViewModel_DESTLabelContent_Hover", resourceCulture);
            }
        }

        public static string FlightViewModel_DOFLabelContent_Hover {
            get {
                return ResourceManager.GetString("FlightViewModel_DOFLabelContent_Hover", resourceCulture);
            }
        }

        public static string FlightViewModel_FltNumberLabelContent_Hover {
            get {
                return ResourceManager.GetString("FlightViewModel_FltNumberLabelContent_Hover", resourceCulture);
            }
        }

        public static string FlightViewModel_STDLabelContent_Hover {
            get {
                return ResourceManager.GetString("FlightViewModel_STDLabelContent_Hover", resourceCulture);
            }
        }
    }
}
