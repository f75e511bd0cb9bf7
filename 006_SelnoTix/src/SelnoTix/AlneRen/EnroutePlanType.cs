#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class EnroutePlanType {
        
        private string methodField;
        
        private float mETWField;
        
        private SegmentResponseType[] segmentsField;
        
        private EnroutePlanTypeECalcType eCalcTypeField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="integer")]
        public string Method {
            get {
                return this.methodField;
            }
            set {
                this.methodField = value;
            }
        }
        
        /// <remarks/>
        public float METW {
            get {
                return this.mETWField;
            }
            set {
                this.mETWField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("Segment", IsNullable=false)]
        public SegmentResponseType[] Segments {
            get {
                return this.segmentsField;
            }
            set {
                this.segmentsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public EnroutePlanTypeECalcType ECalcType {
            get {
                return this.eCalcTypeField;
            }
            set {
                this.eCalcTypeField = value;
            }
        }
    }
}

#pragma warning restore 1591
