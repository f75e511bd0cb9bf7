#pragma warning disable 1591

namespace SelnoTix.AlneRen {
    using System.Xml.Serialization;

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    public class ApTypeResponseType {
        
        private UnitsTypeUnit[] unitsField;
        
        private string solutionIDField;
        
        private string apCodeField;
        
        private string runwayField;
        
        private float mRLWField;
        
        private float mQTWField;
        
        private string flapField;
        
        private float oATField;
        
        private float windDirField;
        
        private float windSpeedField;
        
        private float windCompField;
        
        private string qNHField;
        
        private string limitCodeField;
        
        private string[] switchMsgsField;
        
        private ApTypeResponseTypeMode modeField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("Unit", IsNullable=false)]
        public UnitsTypeUnit[] Units {
            get {
                return this.unitsField;
            }
            set {
                this.unitsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(DataType="integer")]
        public string SolutionID {
            get {
                return this.solutionIDField;
            }
            set {
                this.solutionIDField = value;
            }
        }
        
        /// <remarks/>
        public string ApCode {
            get {
                return this.apCodeField;
            }
            set {
                this.apCodeField = value;
            }
        }
        
        /// <remarks/>
        public string Runway {
            get {
                return this.runwayField;
            }
            set {
                this.runwayField = value;
            }
        }
        
        /// <remarks/>
        public float MRLW {
            get {
                return this.mRLWField;
            }
            set {
                this.mRLWField = value;
            }
        }
        
        /// <remarks/>
        public float MQTW {
            get {
                return this.mQTWField;
            }
            set {
                this.mQTWField = value;
            }
        }
        
        /// <remarks/>
        public string Flap {
            get {
                return this.flapField;
            }
            set {
                this.flapField = value;
            }
        }
        
        /// <remarks/>
        public float OAT {
            get {
                return this.oATField;
            }
            set {
                this.oATField = value;
            }
        }
        
        /// <remarks/>
        public float WindDir {
            get {
                return this.windDirField;
            }
            set {
                this.windDirField = value;
            }
        }
        
        /// <remarks/>
        public float WindSpeed {
            get {
                return this.windSpeedField;
            }
            set {
                this.windSpeedField = value;
            }
        }
        
        /// <remarks/>
        public float WindComp {
            get {
                return this.windCompField;
            }
            set {
                this.windCompField = value;
            }
        }
        
        /// <remarks/>
        public string QNH {
            get {
                return this.qNHField;
            }
            set {
                this.qNHField = value;
            }
        }
        
        /// <remarks/>
        public string LimitCode {
            get {
                return this.limitCodeField;
            }
            set {
                this.limitCodeField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("SwitchMsg", IsNullable=false)]
        public string[] SwitchMsgs {
            get {
                return this.switchMsgsField;
            }
            set {
                this.switchMsgsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public ApTypeResponseTypeMode mode {
            get {
                return this.modeField;
            }
            set {
                this.modeField = value;
            }
        }
    }
}

#pragma warning restore 1591
