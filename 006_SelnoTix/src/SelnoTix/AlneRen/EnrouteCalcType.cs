#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class EnrouteCalcType {
        
        private string fuelBiasField;
        
        private float mFPTOWField;
        
        private DepressProfileType depressProfileField;
        
        private RoutingRequestType routingField;
        
        private SuitableAptType[] suitableAptsField;
        
        private ETOPSType eTOPSField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="integer")]
        public string FuelBias {
            get {
                return this.fuelBiasField;
            }
            set {
                this.fuelBiasField = value;
            }
        }
        
        /// <remarks/>
        public float MFPTOW {
            get {
                return this.mFPTOWField;
            }
            set {
                this.mFPTOWField = value;
            }
        }
        
        /// <remarks/>
        public DepressProfileType DepressProfile {
            get {
                return this.depressProfileField;
            }
            set {
                this.depressProfileField = value;
            }
        }
        
        /// <remarks/>
        public RoutingRequestType Routing {
            get {
                return this.routingField;
            }
            set {
                this.routingField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("SuitableApt", IsNullable=false)]
        public SuitableAptType[] SuitableApts {
            get {
                return this.suitableAptsField;
            }
            set {
                this.suitableAptsField = value;
            }
        }
        
        /// <remarks/>
        public ETOPSType ETOPS {
            get {
                return this.eTOPSField;
            }
            set {
                this.eTOPSField = value;
            }
        }
    }
}

#pragma warning restore 1591
