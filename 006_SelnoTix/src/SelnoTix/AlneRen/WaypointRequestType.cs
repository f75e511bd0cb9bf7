#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class WaypointRequestType {
        
        private string wpIDField;
        
        private string wpFCField;
        
        private float latitudeField;
        
        private float longitudeField;
        
        private float apElevField;
        
        private float altitudeField;
        
        private decimal speedField;
        
        private string eTOField;
        
        private float fOBField;
        
        private WindTempType[] windTempsField;
        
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
        
        /// <remarks/>
        public float ApElev {
            get {
                return this.apElevField;
            }
            set {
                this.apElevField = value;
            }
        }
        
        /// <remarks/>
        public float Altitude {
            get {
                return this.altitudeField;
            }
            set {
                this.altitudeField = value;
            }
        }
        
        /// <remarks/>
        public decimal Speed {
            get {
                return this.speedField;
            }
            set {
                this.speedField = value;
            }
        }
        
        /// <remarks/>
        public string ETO {
            get {
                return this.eTOField;
            }
            set {
                this.eTOField = value;
            }
        }
        
        /// <remarks/>
        public float FOB {
            get {
                return this.fOBField;
            }
            set {
                this.fOBField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("WindTemp", IsNullable=false)]
        public WindTempType[] WindTemps {
            get {
                return this.windTempsField;
            }
            set {
                this.windTempsField = value;
            }
        }
    }
}

#pragma warning restore 1591
