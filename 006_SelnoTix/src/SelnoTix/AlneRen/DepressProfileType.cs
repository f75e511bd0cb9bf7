#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class DepressProfileType {
        
        private string paxOxygenSystemTotalMinutesField;
        
        private StepType[] stepsField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="integer")]
        public string PaxOxygenSystemTotalMinutes {
            get {
                return this.paxOxygenSystemTotalMinutesField;
            }
            set {
                this.paxOxygenSystemTotalMinutesField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("Step", IsNullable=false)]
        public StepType[] Steps {
            get {
                return this.stepsField;
            }
            set {
                this.stepsField = value;
            }
        }
    }
}

#pragma warning restore 1591
