namespace SelnoTix.AlneRen
{
    using System.Xml.Serialization;


    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="https://fpcws.garnerix.aero/Schemas/AllaNor", IsNullable=false)]
    public class AllaNorRlsDataIn
    {
        
        private UnitsTypeUnit[] unitsField;
        
        private string airlineCodeField;
        
        private string systemField;
        
        private string usernameField;
        
        private string flightNumField;
        
        private string sDDField;
        
        private string sTDField;
        
        private string aircraftIDField;
        
        private string aircraftTypeField;
        
        private string engineTypeField;
        
        private ApCodeRlsType[] apCodesRlsField;
        
        private string releaseIDField;
        
        private string releaseVerField;
        
        private float mFPTOWField;
        
        private string mfptowLimitCodeField;
        
        private float mTOWField;
        
        private float sMLDWField;
        
        private float oEWField;
        
        private bool oEWFieldSpecified;
        
        private float oewArmField;
        
        private bool oewArmFieldSpecified;
        
        private float taxiFuelField;
        
        private float enrouteFuelField;
        
        private float minTotalFuelField;
        
        private float maxTotalFuelField;
        
        private string costIndexField;
        
        private float cruiseAltInitialField;
        
        private bool cruiseAltInitialFieldSpecified;
        
        private float fuelBiasField;
        
        private bool fuelBiasFieldSpecified;
        
        private string reportOutPathField;
        
        private string specVerField;
        
        private string productField;
        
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

        [System.Xml.Serialization.XmlArrayItemAttribute("ApCodeRls", IsNullable=false)]
        public ApCodeRlsType[] ApCodesRls
        {
            get
            {
                return this.apCodesRlsField;
            }
            set
            {
                this.apCodesRlsField = value;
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

        [System.Xml.Serialization.XmlElementAttribute(DataType="integer")]
        public string ReleaseVer
        {
            get
            {
                return this.releaseVerField;
            }
            set
            {
                this.releaseVerField = value;
            }
        }

        public float MFPTOW
        {
            get
            {
                return this.mFPTOWField;
            }
            set
            {
                this.mFPTOWField = value;
            }
        }

        public string MfptowLimitCode
        {
            get
            {
                return this.mfptowLimitCodeField;
            }
            set
            {
                this.mfptowLimitCodeField = value;
            }
        }

        public float MTOW
        {
            get
            {
                return this.mTOWField;
            }
            set
            {
                this.mTOWField = value;
            }
        }

        public float SMLDW
        {
            get
            {
                return this.sMLDWField;
            }
            set
            {
                this.sMLDWField = value;
            }
        }

        public float OEW
        {
            get
            {
                return this.oEWField;
            }
            set
            {
                this.oEWField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool OEWSpecified
        {
            get
            {
                return this.oEWFieldSpecified;
            }
            set
            {
                this.oEWFieldSpecified = value;
            }
        }

        public float OewArm
        {
            get
            {
                return this.oewArmField;
            }
            set
            {
                this.oewArmField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool OewArmSpecified
        {
            get
            {
                return this.oewArmFieldSpecified;
            }
            set
            {
                this.oewArmFieldSpecified = value;
            }
        }

        public float TaxiFuel
        {
            get
            {
                return this.taxiFuelField;
            }
            set
            {
                this.taxiFuelField = value;
            }
        }

        public float EnrouteFuel
        {
            get
            {
                return this.enrouteFuelField;
            }
            set
            {
                this.enrouteFuelField = value;
            }
        }

        public float MinTotalFuel
        {
            get
            {
                return this.minTotalFuelField;
            }
            set
            {
                this.minTotalFuelField = value;
            }
        }

        public float MaxTotalFuel
        {
            get
            {
                return this.maxTotalFuelField;
            }
            set
            {
                this.maxTotalFuelField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(DataType="integer")]
        public string CostIndex
        {
            get
            {
                return this.costIndexField;
            }
            set
            {
                this.costIndexField = value;
            }
        }

        public float CruiseAltInitial
        {
            get
            {
                return this.cruiseAltInitialField;
            }
            set
            {
                this.cruiseAltInitialField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool CruiseAltInitialSpecified
        {
            get
            {
                return this.cruiseAltInitialFieldSpecified;
            }
            set
            {
                this.cruiseAltInitialFieldSpecified = value;
            }
        }

        public float FuelBias
        {
            get
            {
                return this.fuelBiasField;
            }
            set
            {
                this.fuelBiasField = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool FuelBiasSpecified
        {
            get
            {
                return this.fuelBiasFieldSpecified;
            }
            set
            {
                this.fuelBiasFieldSpecified = value;
            }
        }

        public string ReportOutPath
        {
            get
            {
                return this.reportOutPathField;
            }
            set
            {
                this.reportOutPathField = value;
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
