namespace SelnoTix.AlneRen
{
    using System.Xml.Serialization;


    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor", IsNullable=false)]
    public class AllaNorLCalcIn
    {
        
        private string airlineCodeField;
        
        private string systemField;
        
        private string usernameField;
        
        private string flightNumField;
        
        private string sDDField;
        
        private string sTDField;
        
        private string apCodeDestField;
        
        private string aircraftIDField;
        
        private string aircraftTypeField;
        
        private string engineTypeField;
        
        private string[] mELsField;
        
        private string[] cDLsField;
        
        private LandingRequestType landingField;
        
        private string specVerField;
        
        private string productField;
        
        private string modeField;
        
        private string requestIDField;
        
        private string deskIPField;
        
        private System.DateTime dTSField;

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

        public string FlightNum
        {
            get
            {
                return this.flightNumField;
            }
            set
            {
                this.flightNumField = value;
            }
        }

        public string SDD
        {
            get
            {
                return this.sDDField;
            }
            set
            {
                this.sDDField = value;
            }
        }

        public string STD
        {
            get
            {
                return this.sTDField;
            }
            set
            {
                this.sTDField = value;
            }
        }

        public string ApCodeDest
        {
            get
            {
                return this.apCodeDestField;
            }
            set
            {
                this.apCodeDestField = value;
            }
        }

        public string AircraftID
        {
            get
            {
                return this.aircraftIDField;
            }
            set
            {
                this.aircraftIDField = value;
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

        [System.Xml.Serialization.XmlArrayItemAttribute("MEL", IsNullable=false)]
        public string[] MELs
        {
            get
            {
                return this.mELsField;
            }
            set
            {
                this.mELsField = value;
            }
        }

        [System.Xml.Serialization.XmlArrayItemAttribute("CDL", IsNullable=false)]
        public string[] CDLs
        {
            get
            {
                return this.cDLsField;
            }
            set
            {
                this.cDLsField = value;
            }
        }

        public LandingRequestType Landing
        {
            get
            {
                return this.landingField;
            }
            set
            {
                this.landingField = value;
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

        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string Mode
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
