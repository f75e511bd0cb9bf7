#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class DiversionAptType {
        
        private string apCodeField;
        
        private string routeDescField;
        
        private string eTAEarliestField;
        
        private string eTALatestField;
        
        private RoutingResponseType routingField;
        
        private string segMaxTerrainElevField;
        
        private float segCriticalFuelEngineInopField;
        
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
        public string RouteDesc {
            get {
                return this.routeDescField;
            }
            set {
                this.routeDescField = value;
            }
        }
        
        /// <remarks/>
        public string ETAEarliest {
            get {
                return this.eTAEarliestField;
            }
            set {
                this.eTAEarliestField = value;
            }
        }
        
        /// <remarks/>
        public string ETALatest {
            get {
                return this.eTALatestField;
            }
            set {
                this.eTALatestField = value;
            }
        }
        
        /// <remarks/>
        public RoutingResponseType Routing {
            get {
                return this.routingField;
            }
            set {
                this.routingField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="integer")]
        public string SegMaxTerrainElev {
            get {
                return this.segMaxTerrainElevField;
            }
            set {
                this.segMaxTerrainElevField = value;
            }
        }
        
        /// <remarks/>
        public float SegCriticalFuelEngineInop {
            get {
                return this.segCriticalFuelEngineInopField;
            }
            set {
                this.segCriticalFuelEngineInopField = value;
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
