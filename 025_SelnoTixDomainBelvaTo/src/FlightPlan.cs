namespace SelnoTix.Domain.BelvaTo {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true, Namespace="http://aeec.aviation-ia.net/633")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="http://aeec.aviation-ia.net/633", IsNullable=false)]
    public class FlightPlan {
        
        private M633Header m633HeaderField;
        
        private M633SupplementaryHeader m633SupplementaryHeaderField;
        
        private FlightInfo flightInfoField;
        
        private RemarksTypeRemark[] remarksField;
        
        private FlightPlanHeader flightPlanHeaderField;
        
        private FuelHeader fuelHeaderField;
        
        private WeightHeader weightHeaderField;
        
        private Waypoints waypointsField;
        
        private FlightPlanSummary flightPlanSummaryField;
        
        private FlightPlanNonStandardFlightPlanningType nonStandardFlightPlanningTypeField;
        
        private FlightPlanETOPSSummary eTOPSSummaryField;
        
        private AlternateRoute[] alternateRoutesField;
        
        private FlightPlanAirportData[] airportDataListField;
        
        private FlightPlanContingencySavingHeader contingencySavingHeaderField;
        
        private FlightPlanFuelStatistic[] fuelStatisticsField;
        
        private FlightPlanTankeringInfo tankeringInfoField;
        
        private System.Xml.XmlElement anyField;
        
        private System.DateTime computedTimeField;

        private bool computedTimeFieldSpecified;

        private string flightPlanIdField;

        private string cancelsIdField;

        private FlightPlanCategory categoryField;

        private string linkedFlightPlanField;

        public FlightPlan() {
            this.categoryField = FlightPlanCategory.normal;
        }
        
        public M633Header M633Header {
            get {
                return this.m633HeaderField;
            }
            set {
                this.m633HeaderField = value;
            }
        }
        
        public M633SupplementaryHeader M633SupplementaryHeader {
            get {
                return this.m633SupplementaryHeaderField;
            }
            set {
                this.m633SupplementaryHeaderField = value;
            }
        }
        
        public FlightInfo FlightInfo {
            get {
                return this.flightInfoField;
            }
            set {
                this.flightInfoField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("Remark", IsNullable=false)]
        public RemarksTypeRemark[] Remarks {
            get {
                return this.remarksField;
            }
            set {
                this.remarksField = value;
            }
        }
        
        public FlightPlanHeader FlightPlanHeader {
            get {
                return this.flightPlanHeaderField;
            }
            set {
                this.flightPlanHeaderField = value;
            }
        }
        
        public FuelHeader FuelHeader {
            get {
                return this.fuelHeaderField;
            }
            set {
                this.fuelHeaderField = value;
            }
        }
        
        public WeightHeader WeightHeader {
            get {
                return this.weightHeaderField;
            }
            set {
                this.weightHeaderField = value;
            }
        }
        
        public Waypoints Waypoints {
            get {
                return this.waypointsField;
            }
            set {
                this.waypointsField = value;
            }
        }
        
        public FlightPlanSummary FlightPlanSummary {
            get {
                return this.flightPlanSummaryField;
            }
            set {
                this.flightPlanSummaryField = value;
            }
        }
        
        public FlightPlanNonStandardFlightPlanningType NonStandardFlightPlanningType {
            get {
                return this.nonStandardFlightPlanningTypeField;
            }
            set {
                this.nonStandardFlightPlanningTypeField = value;
            }
        }
        
        public FlightPlanETOPSSummary ETOPSSummary {
            get {
                return this.eTOPSSummaryField;
            }
            set {
                this.eTOPSSummaryField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("AlternateRoute", IsNullable=false)]
        public AlternateRoute[] AlternateRoutes {
            get {
                return this.alternateRoutesField;
            }
            set {
                this.alternateRoutesField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("AirportData", IsNullable=false)]
        public FlightPlanAirportData[] AirportDataList {
            get {
                return this.airportDataListField;
            }
            set {
                this.airportDataListField = value;
            }
        }
        
        public FlightPlanContingencySavingHeader ContingencySavingHeader {
            get {
                return this.contingencySavingHeaderField;
            }
            set {
                this.contingencySavingHeaderField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("FuelStatistic", IsNullable=false)]
        public FlightPlanFuelStatistic[] FuelStatistics {
            get {
                return this.fuelStatisticsField;
            }
            set {
                this.fuelStatisticsField = value;
            }
        }
        
        public FlightPlanTankeringInfo TankeringInfo {
            get {
                return this.tankeringInfoField;
            }
            set {
                this.tankeringInfoField = value;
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
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.DateTime computedTime {
            get {
                return this.computedTimeField;
            }
            set {
                this.computedTimeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public bool computedTimeSpecified {
            get {
                return this.computedTimeFieldSpecified;
            }
            set {
                this.computedTimeFieldSpecified = value;
            }
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string flightPlanId {
            get {
                return this.flightPlanIdField;
            }
            set {
                this.flightPlanIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string cancelsId {
            get {
                return this.cancelsIdField;
            }
            set {
                this.cancelsIdField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(FlightPlanCategory.normal)]
        public FlightPlanCategory category {
            get {
                return this.categoryField;
            }
            set {
                this.categoryField = value;
            }
        }
        
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string linkedFlightPlan {
            get {
                return this.linkedFlightPlanField;
            }
            set {
                this.linkedFlightPlanField = value;
            }
        }
    }
}
