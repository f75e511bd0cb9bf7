#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class WindTempType {
        
        private float tempField;
        
        private float dewPointField;
        
        private bool dewPointFieldSpecified;
        
        private float windDirField;
        
        private float windSpeedField;
        
        private WindTempTypeAlt altField;
        
        /// <remarks/>
        public float Temp {
            get {
                return this.tempField;
            }
            set {
                this.tempField = value;
            }
        }
        
        /// <remarks/>
        public float DewPoint {
            get {
                return this.dewPointField;
            }
            set {
                this.dewPointField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool DewPointSpecified {
            get {
                return this.dewPointFieldSpecified;
            }
            set {
                this.dewPointFieldSpecified = value;
            }
        }
        
        /// <remarks/>
        public float WindDir {
            get {
                return this.windDirField;
            }
            set {
                this.windDirField = value;
            }
        }
        
        /// <remarks/>
        public float WindSpeed {
            get {
                return this.windSpeedField;
            }
            set {
                this.windSpeedField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public WindTempTypeAlt Alt {
            get {
                return this.altField;
            }
            set {
                this.altField = value;
            }
        }
    }
}

#pragma warning restore 1591
