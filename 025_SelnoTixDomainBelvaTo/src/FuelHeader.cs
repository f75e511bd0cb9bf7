namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://aeec.aviation-ia.net/633", IsNullable=false)]
    public class FuelHeader {
        
        private FuelHeaderLineBasicType tripFuelField;
        
        private FuelHeaderLineContingencyType contingencyFuelField;
        
        private FuelHeaderLineAirportType[] alternateFuelsField;
        
        private FuelHeaderLineBasicType finalReserveField;
        
        private FuelHeaderLineContingencyType reserveFuelField;
        
        private FuelHeaderLineBasicType eTOPSFuelField;
        
        private FuelHeaderLineBasicType contingencySavingsAdditionalFuelField;
        
        private FuelHeaderLineReasonType[] additionalFuelsField;
        
        private FuelHeaderLineReasonType[] extraFuelsField;
        
        private FuelHeaderPossibleExtraFuel possibleExtraFuelField;
        
        private FuelHeaderLineBasicType takeOffFuelField;
        
        private FuelHeaderLineBasicType taxiFuelField;
        
        private FuelHeaderLineBlockType blockFuelField;
        
        private FuelHeaderLineBasicType arrivalFuelField;
        
        private FuelHeaderAdjustments[] adjustmentsField;
        
        private System.Xml.XmlElement anyField;
        
        public FuelHeaderLineBasicType TripFuel {
            get {
                return this.tripFuelField;
            }
            set {
                this.tripFuelField = value;
            }
        }
        
        public FuelHeaderLineContingencyType ContingencyFuel {
            get {
                return this.contingencyFuelField;
            }
            set {
                this.contingencyFuelField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("AlternateFuel", IsNullable=false)]
        public FuelHeaderLineAirportType[] AlternateFuels {
            get {
                return this.alternateFuelsField;
            }
            set {
                this.alternateFuelsField = value;
            }
        }
        
        public FuelHeaderLineBasicType FinalReserve {
            get {
                return this.finalReserveField;
            }
            set {
                this.finalReserveField = value;
            }
        }
        
        public FuelHeaderLineContingencyType ReserveFuel {
            get {
                return this.reserveFuelField;
            }
            set {
                this.reserveFuelField = value;
            }
        }
        
        public FuelHeaderLineBasicType ETOPSFuel {
            get {
                return this.eTOPSFuelField;
            }
            set {
                this.eTOPSFuelField = value;
            }
        }
        
        public FuelHeaderLineBasicType ContingencySavingsAdditionalFuel {
            get {
                return this.contingencySavingsAdditionalFuelField;
            }
            set {
                this.contingencySavingsAdditionalFuelField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("AdditionalFuel", IsNullable=false)]
        public FuelHeaderLineReasonType[] AdditionalFuels {
            get {
                return this.additionalFuelsField;
            }
            set {
                this.additionalFuelsField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("ExtraFuel", IsNullable=false)]
        public FuelHeaderLineReasonType[] ExtraFuels {
            get {
                return this.extraFuelsField;
            }
            set {
                this.extraFuelsField = value;
            }
        }
        
        public FuelHeaderPossibleExtraFuel PossibleExtraFuel {
            get {
                return this.possibleExtraFuelField;
            }
            set {
                this.possibleExtraFuelField = value;
            }
        }
        
        public FuelHeaderLineBasicType TakeOffFuel {
            get {
                return this.takeOffFuelField;
            }
            set {
                this.takeOffFuelField = value;
            }
        }
        
        public FuelHeaderLineBasicType TaxiFuel {
            get {
                return this.taxiFuelField;
            }
            set {
                this.taxiFuelField = value;
            }
        }
        
        public FuelHeaderLineBlockType BlockFuel {
            get {
                return this.blockFuelField;
            }
            set {
                this.blockFuelField = value;
            }
        }
        
        public FuelHeaderLineBasicType ArrivalFuel {
            get {
                return this.arrivalFuelField;
            }
            set {
                this.arrivalFuelField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("Adjustments")]
        public FuelHeaderAdjustments[] Adjustments {
            get {
                return this.adjustmentsField;
            }
            set {
                this.adjustmentsField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAnyElementAttribute()]
        public System.Xml.XmlElement Any {
            get {
                return this.anyField;
            }
            set {
                this.anyField = value;
            }
        }
    }
}
