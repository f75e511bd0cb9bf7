#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class SegmentResponseType {
        
        private SegmentDefinitionResponseType segStartField;
        
        private SegmentDefinitionResponseType segEndField;
        
        private DiversionAptType[] diversionAptsField;
        
        /// <remarks/>
        public SegmentDefinitionResponseType SegStart {
            get {
                return this.segStartField;
            }
            set {
                this.segStartField = value;
            }
        }
        
        /// <remarks/>
        public SegmentDefinitionResponseType SegEnd {
            get {
                return this.segEndField;
            }
            set {
                this.segEndField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("DiversionApt", IsNullable=false)]
        public DiversionAptType[] DiversionApts {
            get {
                return this.diversionAptsField;
            }
            set {
                this.diversionAptsField = value;
            }
        }
    }

}

#pragma warning restore 1591
