namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    public class FuelHeaderAdjustmentsAffectedItems {
        
        private FuelHeaderAdjustmentsAffectedItemsAdjustment[] adjustmentField;
        
        private string deviationReasonChangeField;
        
        private string unitField;
        
        [System.Xml.Serialization.XmlElementAttribute("Adjustment")]
        public FuelHeaderAdjustmentsAffectedItemsAdjustment[] Adjustment {
            get {
                return this.adjustmentField;
            }
            set {
                this.adjustmentField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string deviationReasonChange {
            get {
                return this.deviationReasonChangeField;
            }
            set {
                this.deviationReasonChangeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string unit {
            get {
                return this.unitField;
            }
            set {
                this.unitField = value;
            }
        }
    }
}
