#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class SuitableAptType {
        
        private string apCodeField;
        
        private float latitudeField;
        
        private float longitudeField;
        
        private float apElevField;
        
        private ExceptionsTypeException[] exceptionsField;
        
        private SuitableAptTypeApplicability applicabilityField;
        
        private bool preferredField;
        
        /// <remarks/>
        public string ApCode {
            get {
                return this.apCodeField;
            }
            set {
                this.apCodeField = value;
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
        [System.Xml.Serialization.XmlArrayItemAttribute("Exception", IsNullable=false)]
        public ExceptionsTypeException[] Exceptions {
            get {
                return this.exceptionsField;
            }
            set {
                this.exceptionsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public SuitableAptTypeApplicability Applicability {
            get {
                return this.applicabilityField;
            }
            set {
                this.applicabilityField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public bool Preferred {
            get {
                return this.preferredField;
            }
            set {
                this.preferredField = value;
            }
        }
    }
}

#pragma warning restore 1591
