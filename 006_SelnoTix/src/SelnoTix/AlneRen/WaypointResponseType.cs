#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class WaypointResponseType {
        
        private string wpIDField;
        
        private string wpFCField;
        
        private float latitudeField;
        
        private float longitudeField;
        
        /// <remarks/>
        public string WpID {
            get {
                return this.wpIDField;
            }
            set {
                this.wpIDField = value;
            }
        }
        
        /// <remarks/>
        public string WpFC {
            get {
                return this.wpFCField;
            }
            set {
                this.wpFCField = value;
            }
        }
        
        /// <remarks/>
        public float Latitude {
            get {
                return this.latitudeField;
            }
            set {
                this.latitudeField = value;
            }
        }
        
        /// <remarks/>
        public float Longitude {
            get {
                return this.longitudeField;
            }
            set {
                this.longitudeField = value;
            }
        }
    }
}

#pragma warning restore 1591
