namespace SelnoTix.AlneRen
{
    using System.Xml.Serialization;


    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor", IsNullable=false)]
    public class AllaNorRlsSentIn
    {
        
        private string airlineCodeField;
        
        private string systemField;
        
        private string usernameField;
        
        private string flightNumField;
        
        private string sDDField;
        
        private string apCodeOriginField;
        
        private string releaseIDField;
        
        private string specVerField;
        
        private string productField;
        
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

        public string ApCodeOrigin
        {
            get
            {
                return this.apCodeOriginField;
            }
            set
            {
                this.apCodeOriginField = value;
            }
        }

        public string ReleaseID
        {
            get
            {
                return this.releaseIDField;
            }
            set
            {
                this.releaseIDField = value;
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
