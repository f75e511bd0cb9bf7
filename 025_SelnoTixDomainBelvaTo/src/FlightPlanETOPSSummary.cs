namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    public class FlightPlanETOPSSummary {
        
        private FlightPlanETOPSSummaryCriticalPosition[] criticalPositionsField;
        
        private AirportIdentificationType[] adequateAirportsField;
        
        private System.Xml.XmlElement anyField;
        
        private string borderTimeField;
        
        private string ruleTimeField;
        
        [System.Xml.Serialization.XmlArrayItemAttribute("CriticalPosition", IsNullable=false)]
        public FlightPlanETOPSSummaryCriticalPosition[] CriticalPositions {
            get {
                return this.criticalPositionsField;
            }
            set {
                this.criticalPositionsField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("AdequateAirport", IsNullable=false)]
        public AirportIdentificationType[] AdequateAirports {
            get {
                return this.adequateAirportsField;
            }
            set {
                this.adequateAirportsField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAnyElementAttribute()]
        public System.Xml.XmlElement Any {
            get {
                return this.anyField;
            }
            set {
                this.anyField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="duration")]
        public string borderTime {
            get {
                return this.borderTimeField;
            }
            set {
                this.borderTimeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="duration")]
        public string ruleTime {
            get {
                return this.ruleTimeField;
            }
            set {
                this.ruleTimeField = value;
            }
        }
    }
}
