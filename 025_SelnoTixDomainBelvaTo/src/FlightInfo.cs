namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://aeec.aviation-ia.net/633", IsNullable=false)]
    public class FlightInfo {
        
        private string captainField;

        private string aTCCallsignField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string captain {
            get {
                return this.captainField;
            }
            set {
                this.captainField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string aTCCallsign {
            get {
                return this.aTCCallsignField;
            }
            set {
                this.aTCCallsignField = value;
            }
        }
    }
}
