namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://aeec.aviation-ia.net/633", IsNullable=false)]
    public class FlightPlanSummary {
        
        private System.DateTime scheduledTimeOfArrivalField;

        private bool scheduledTimeOfArrivalFieldSpecified;

        private TimeType cTOTField;
        
        private TimeBasicType outTimeField;
        
        private TimeBasicType offTimeField;
        
        private TimeBasicType onTimeField;
        
        private TimeBasicType inTimeField;
        
        private DurationBasicType blockTimeField;
        
        private DurationBasicType taxiOutTimeField;
        
        private DurationBasicType flightTimeField;
        
        private DurationBasicType taxiInTimeField;
        
        private FlightPlanSummaryEngineFuel engineFuelField;
        
        private System.Xml.XmlElement anyField;
        
        public System.DateTime ScheduledTimeOfArrival {
            get {
                return this.scheduledTimeOfArrivalField;
            }
            set {
                this.scheduledTimeOfArrivalField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool ScheduledTimeOfArrivalSpecified {
            get {
                return this.scheduledTimeOfArrivalFieldSpecified;
            }
            set {
                this.scheduledTimeOfArrivalFieldSpecified = value;
            }
        }

        public TimeType CTOT {
            get {
                return this.cTOTField;
            }
            set {
                this.cTOTField = value;
            }
        }
        
        public TimeBasicType OutTime {
            get {
                return this.outTimeField;
            }
            set {
                this.outTimeField = value;
            }
        }
        
        public TimeBasicType OffTime {
            get {
                return this.offTimeField;
            }
            set {
                this.offTimeField = value;
            }
        }
        
        public TimeBasicType OnTime {
            get {
                return this.onTimeField;
            }
            set {
                this.onTimeField = value;
            }
        }
        
        public TimeBasicType InTime {
            get {
                return this.inTimeField;
            }
            set {
                this.inTimeField = value;
            }
        }
        
        public DurationBasicType BlockTime {
            get {
                return this.blockTimeField;
            }
            set {
                this.blockTimeField = value;
            }
        }
        
        public DurationBasicType TaxiOutTime {
            get {
                return this.taxiOutTimeField;
            }
            set {
                this.taxiOutTimeField = value;
            }
        }
        
        public DurationBasicType FlightTime {
            get {
                return this.flightTimeField;
            }
            set {
                this.flightTimeField = value;
            }
        }
        
        public DurationBasicType TaxiInTime {
            get {
                return this.taxiInTimeField;
            }
            set {
                this.taxiInTimeField = value;
            }
        }
        
        public FlightPlanSummaryEngineFuel EngineFuel {
            get {
                return this.engineFuelField;
            }
            set {
                this.engineFuelField = value;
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
