namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    public class FlightPlanNonStandardFlightPlanningType {
        
        private FlightPlanNonStandardFlightPlanningTypeContingencySaving contingencySavingField;

        private bool contingencySavingFieldSpecified;

        private bool eTOPSField;

        private bool eTOPSFieldSpecified;

        private FlightPlanNonStandardFlightPlanningTypeSpecialCase specialCaseField;

        private bool specialCaseFieldSpecified;

        private System.Xml.XmlElement anyField;
        
        public FlightPlanNonStandardFlightPlanningTypeContingencySaving ContingencySaving {
            get {
                return this.contingencySavingField;
            }
            set {
                this.contingencySavingField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ContingencySavingSpecified {
            get {
                return this.contingencySavingFieldSpecified;
            }
            set {
                this.contingencySavingFieldSpecified = value;
            }
        }
        
        public bool ETOPS {
            get {
                return this.eTOPSField;
            }
            set {
                this.eTOPSField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ETOPSSpecified {
            get {
                return this.eTOPSFieldSpecified;
            }
            set {
                this.eTOPSFieldSpecified = value;
            }
        }
        
        public FlightPlanNonStandardFlightPlanningTypeSpecialCase SpecialCase {
            get {
                return this.specialCaseField;
            }
            set {
                this.specialCaseField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool SpecialCaseSpecified {
            get {
                return this.specialCaseFieldSpecified;
            }
            set {
                this.specialCaseFieldSpecified = value;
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
    }
}
