namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://aeec.aviation-ia.net/633", IsNullable=false)]
    public class WeightHeader {
        
        private WeightHeaderLineBasicType dryOperatingWeightField;
        
        private WeightHeaderLineBasicType loadField;
        
        private WeightHeaderLineLimitedType zeroFuelWeightField;
        
        private WeightHeaderLineLimitedType takeoffWeightField;
        
        private WeightHeaderLineLimitedType landingWeightField;
        
        private System.Xml.XmlElement anyField;
        
        public WeightHeaderLineBasicType DryOperatingWeight {
            get {
                return this.dryOperatingWeightField;
            }
            set {
                this.dryOperatingWeightField = value;
            }
        }
        
        public WeightHeaderLineBasicType Load {
            get {
                return this.loadField;
            }
            set {
                this.loadField = value;
            }
        }
        
        public WeightHeaderLineLimitedType ZeroFuelWeight {
            get {
                return this.zeroFuelWeightField;
            }
            set {
                this.zeroFuelWeightField = value;
            }
        }
        
        public WeightHeaderLineLimitedType TakeoffWeight {
            get {
                return this.takeoffWeightField;
            }
            set {
                this.takeoffWeightField = value;
            }
        }
        
        public WeightHeaderLineLimitedType LandingWeight {
            get {
                return this.landingWeightField;
            }
            set {
                this.landingWeightField = value;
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
