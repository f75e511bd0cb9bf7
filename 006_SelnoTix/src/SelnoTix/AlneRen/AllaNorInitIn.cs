#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor", IsNullable=false)]
    public class AllaNorInitIn {
        
        private string specVerField;
        
        private string productField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="positiveInteger")]
        public string SpecVer {
            get {
                return this.specVerField;
            }
            set {
                this.specVerField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Product {
            get {
                return this.productField;
            }
            set {
                this.productField = value;
            }
        }
    }
}

#pragma warning restore 1591
