namespace SelnoTix.AlneRen
{
    using System.Xml.Serialization;


    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor", IsNullable=false)]
    public class AllaNorARIn
    {
        
        private UnitsTypeUnit[] unitsField;
        
        private string airlineCodeField;
        
        private string systemField;
        
        private string usernameField;
        
        private string aircraftTypeField;
        
        private string engineTypeField;
        
        private string edField;
        
        private string etField;
        
        private string apCodeField;
        
        private float windDirField;
        
        private float windSpeedField;
        
        private string specVerField;
        
        private string productField;
        
        private AllaNorARInMode modeField;
        
        private string requestIDField;
        
        private string deskIPField;
        
        private System.DateTime dTSField;

        [System.Xml.Serialization.XmlArrayItemAttribute("Unit", IsNullable=false)]
        public UnitsTypeUnit[] Units
        {
            get
            {
                return this.unitsField;
            }
            set
            {
                this.unitsField = value;
            }
        }

        public string AirlineCode
        {
            get
            {
                return this.airlineCodeField;
            }
            set
            {
                this.airlineCodeField = value;
            }
        }

        public string System
        {
            get
            {
                return this.systemField;
            }
            set
            {
                this.systemField = value;
            }
        }

        public string Username
        {
            get
            {
                return this.usernameField;
            }
            set
            {
                this.usernameField = value;
            }
        }

        public string AircraftType
        {
            get
            {
                return this.aircraftTypeField;
            }
            set
            {
                this.aircraftTypeField = value;
            }
        }

        public string EngineType
        {
            get
            {
                return this.engineTypeField;
            }
            set
            {
                this.engineTypeField = value;
            }
        }

        public string ED
        {
            get
            {
                return this.edField;
            }
            set
            {
                this.edField = value;
            }
        }

        public string ET
        {
            get
            {
                return this.etField;
            }
            set
            {
                this.etField = value;
            }
        }

        public string ApCode
        {
            get
            {
                return this.apCodeField;
            }
            set
            {
                this.apCodeField = value;
            }
        }

        public float WindDir
        {
            get
            {
                return this.windDirField;
            }
            set
            {
                this.windDirField = value;
            }
        }

        public float WindSpeed
        {
            get
            {
                return this.windSpeedField;
            }
            set
            {
                this.windSpeedField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="positiveInteger")]
        public string SpecVer
        {
            get
            {
                return this.specVerField;
            }
            set
            {
                this.specVerField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Product
        {
            get
            {
                return this.productField;
            }
            set
            {
                this.productField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public AllaNorARInMode Mode
        {
            get
            {
                return this.modeField;
            }
            set
            {
                this.modeField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string RequestID
        {
            get
            {
                return this.requestIDField;
            }
            set
            {
                this.requestIDField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string DeskIP
        {
            get
            {
                return this.deskIPField;
            }
            set
            {
                this.deskIPField = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime DTS
        {
            get
            {
                return this.dTSField;
            }
            set
            {
                this.dTSField = value;
            }
        }
    }
}
