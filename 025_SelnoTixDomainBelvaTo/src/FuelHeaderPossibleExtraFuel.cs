namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    public class FuelHeaderPossibleExtraFuel {
        
        private WeightType possibleExtraField;
        
        private FuelHeaderPossibleExtraFuelMaximumFuelWeight maximumFuelWeightField;
        
        private VolumeType tankVolumeField;
        
        private string reasonField;
        
        public WeightType PossibleExtra {
            get {
                return this.possibleExtraField;
            }
            set {
                this.possibleExtraField = value;
            }
        }
        
        public FuelHeaderPossibleExtraFuelMaximumFuelWeight MaximumFuelWeight {
            get {
                return this.maximumFuelWeightField;
            }
            set {
                this.maximumFuelWeightField = value;
            }
        }
        
        public VolumeType TankVolume {
            get {
                return this.tankVolumeField;
            }
            set {
                this.tankVolumeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string reason {
            get {
                return this.reasonField;
            }
            set {
                this.reasonField = value;
            }
        }
    }
}
