namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://aeec.aviation-ia.net/633", IsNullable=false)]
    public class FlightPlanHeader {
        
        private FlightPlanHeaderAuthorInformation authorInformationField;
        
        private float performanceFactorField;

        private bool performanceFactorFieldSpecified;

        private FlowType averageFuelFlowField;
        
        private RouteInformation routeInformationField;

        private System.Xml.XmlElement anyField;
        
        public FlightPlanHeaderAuthorInformation AuthorInformation {
            get {
                return this.authorInformationField;
            }
            set {
                this.authorInformationField = value;
            }
        }
        
        public float PerformanceFactor {
            get {
                return this.performanceFactorField;
            }
            set {
                this.performanceFactorField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool PerformanceFactorSpecified {
            get {
                return this.performanceFactorFieldSpecified;
            }
            set {
                this.performanceFactorFieldSpecified = value;
            }
        }
        
        public FlowType AverageFuelFlow {
            get {
                return this.averageFuelFlowField;
            }
            set {
                this.averageFuelFlowField = value;
            }
        }
        
        public RouteInformation RouteInformation {
            get {
                return this.routeInformationField;
            }
            set {
                this.routeInformationField = value;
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
