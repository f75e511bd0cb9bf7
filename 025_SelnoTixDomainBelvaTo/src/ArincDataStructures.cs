using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace SelnoTix.Domain.BelvaTo
{
    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class DurationType
    {
        private string valueField;
        private DurationTypeCorrectedValue correctedValueField;
        private string[] textField;

        [XmlElement(DataType = "duration")]
        public string Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public DurationTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class MachNumberType
    {
        private decimal valueField;
        private decimal correctedValueField;
        private bool correctedValueFieldSpecified;
        private string[] textField;

        public decimal Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public decimal CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
        [XmlIgnore]
        public bool CorrectedValueSpecified
        {
            get { return this.correctedValueFieldSpecified; }
            set { this.correctedValueFieldSpecified = value; }
        }
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SpeedTypeCorrectedValue
    {
        private speedUnitType unitField;
        private string sourceField;
        private string[] textField;
        public SpeedTypeCorrectedValue()
        {
            this.unitField = speedUnitType.kt;
        }

        [XmlAttribute]
        [DefaultValue(speedUnitType.kt)]
        public speedUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
        }
        [XmlAttribute]
        public string source
        {
            get { return this.sourceField; }
            set { this.sourceField = value; }
        }
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AltitudeTypeCorrectedValue
    {
        private altitudeUnitType unitField;
        private string sourceField;
        private string[] textField;
        public AltitudeTypeCorrectedValue()
        {
            this.unitField = altitudeUnitType.ft100;
        }

        [XmlAttribute]
        [DefaultValue(altitudeUnitType.ft100)]
        public altitudeUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
        }
        [XmlAttribute]
        public string source
        {
            get { return this.sourceField; }
            set { this.sourceField = value; }
        }
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class WaypointType
    {
        private WaypointTypeCoordinates coordinatesField;

        private WaypointTypeAirway airwayField;

        private AltitudeBasicType altitudeField;

        private AltitudeType minimumSafeAltitudeField;

        private WindType segmentWindField;

        private WaypointTypeSegmentShearRate segmentShearRateField;

        private TemperatureType segmentTemperatureField;

        private TemperatureType segmentISADeviationField;

        private AltitudeType tropopauseField;

        private SpeedBasicType trueAirSpeedField;

        private MachNumberBasicType machNumberField;

        private SpeedBasicType indicatedAirSpeedField;

        private SpeedBasicType groundSpeedField;

        private Tracks tracksField;

        private DistanceType groundDistanceField;

        private DistanceType remainingGroundDistanceField;

        private DistanceType airDistanceField;

        private DistanceType remainingAirDistanceField;

        private DurationBasicType timeFromPreviousWaypointField;

        private TimeBasicType timeOverWaypointField;

        private DurationBasicType cumulatedFlightTimeField;

        private DurationBasicType remainingFlightTimeField;

        private WaypointTypeBurnOff burnOffField;

        private WaypointTypeCumulatedBurnOff cumulatedBurnOffField;

        private WeightType cumulatedBurnOffDifferenceField;

        private WeightType calculatedFuelOnBoardField;

        private WaypointTypeFuelOnBoard fuelOnBoardField;

        private WeightType fuelOnBoardDifferenceField;

        private WeightType leakDetectionField;

        private WaypointTypeAircraftWeight aircraftWeightField;

        private WeightType minimumFuelOnBoardField;

        private RemarksTypeRemark[] remarksField;

        private string[] functionField;

        private WaypointTypeAirspace airspaceField;

        private System.Xml.XmlElement anyField;

        private string waypointIdField;

        private string waypointNameField;

        private string countryICAOCodeField;

        private string waypointLongNameField;

        private string sequenceIdField;

        private bool passedField;

        private bool passedFieldSpecified;

        private bool updateRequestedField;

        private bool updateRequestedFieldSpecified;

        private WaypointTypeCreationMethod creationMethodField;

        private bool deletedField;

        private bool deletedFieldSpecified;

        public WaypointType()
        {
            this.creationMethodField = WaypointTypeCreationMethod.auto;
        }
        public WaypointTypeCoordinates Coordinates
        {
            get { return this.coordinatesField; }
            set { this.coordinatesField = value; }
        }
        public WaypointTypeAirway Airway
        {
            get { return this.airwayField; }
            set { this.airwayField = value; }
        }
        public AltitudeBasicType Altitude
        {
            get { return this.altitudeField; }
            set { this.altitudeField = value; }
        }
        public AltitudeType MinimumSafeAltitude
        {
            get { return this.minimumSafeAltitudeField; }
            set { this.minimumSafeAltitudeField = value; }
        }
        public WindType SegmentWind
        {
            get { return this.segmentWindField; }
            set { this.segmentWindField = value; }
        }
        public WaypointTypeSegmentShearRate SegmentShearRate
        {
            get { return this.segmentShearRateField; }
            set { this.segmentShearRateField = value; }
        }
        public TemperatureType SegmentTemperature
        {
            get { return this.segmentTemperatureField; }
            set { this.segmentTemperatureField = value; }
        }
        public TemperatureType SegmentISADeviation
        {
            get { return this.segmentISADeviationField; }
            set { this.segmentISADeviationField = value; }
        }
        public AltitudeType Tropopause
        {
            get { return this.tropopauseField; }
            set { this.tropopauseField = value; }
        }
        public SpeedBasicType TrueAirSpeed
        {
            get { return this.trueAirSpeedField; }
            set { this.trueAirSpeedField = value; }
        }
        public MachNumberBasicType MachNumber
        {
            get { return this.machNumberField; }
            set { this.machNumberField = value; }
        }
        public SpeedBasicType IndicatedAirSpeed
        {
            get { return this.indicatedAirSpeedField; }
            set { this.indicatedAirSpeedField = value; }
        }
        public SpeedBasicType GroundSpeed
        {
            get { return this.groundSpeedField; }
            set { this.groundSpeedField = value; }
        }
        public Tracks Tracks
        {
            get { return this.tracksField; }
            set { this.tracksField = value; }
        }
        public DistanceType GroundDistance
        {
            get { return this.groundDistanceField; }
            set { this.groundDistanceField = value; }
        }
        public DistanceType RemainingGroundDistance
        {
            get { return this.remainingGroundDistanceField; }
            set { this.remainingGroundDistanceField = value; }
        }
        public DistanceType AirDistance
        {
            get { return this.airDistanceField; }
            set { this.airDistanceField = value; }
        }
        public DistanceType RemainingAirDistance
        {
            get { return this.remainingAirDistanceField; }
            set { this.remainingAirDistanceField = value; }
        }
        public DurationBasicType TimeFromPreviousWaypoint
        {
            get { return this.timeFromPreviousWaypointField; }
            set { this.timeFromPreviousWaypointField = value; }
        }
        public TimeBasicType TimeOverWaypoint
        {
            get { return this.timeOverWaypointField; }
            set { this.timeOverWaypointField = value; }
        }
        public DurationBasicType CumulatedFlightTime
        {
            get { return this.cumulatedFlightTimeField; }
            set { this.cumulatedFlightTimeField = value; }
        }
        public DurationBasicType RemainingFlightTime
        {
            get { return this.remainingFlightTimeField; }
            set { this.remainingFlightTimeField = value; }
        }
        public WaypointTypeBurnOff BurnOff
        {
            get { return this.burnOffField; }
            set { this.burnOffField = value; }
        }
        public WaypointTypeCumulatedBurnOff CumulatedBurnOff
        {
            get { return this.cumulatedBurnOffField; }
            set { this.cumulatedBurnOffField = value; }
        }
        public WeightType CumulatedBurnOffDifference
        {
            get { return this.cumulatedBurnOffDifferenceField; }
            set { this.cumulatedBurnOffDifferenceField = value; }
        }
        public WeightType CalculatedFuelOnBoard
        {
            get { return this.calculatedFuelOnBoardField; }
            set { this.calculatedFuelOnBoardField = value; }
        }
        public WaypointTypeFuelOnBoard FuelOnBoard
        {
            get { return this.fuelOnBoardField; }
            set { this.fuelOnBoardField = value; }
        }
        public WeightType FuelOnBoardDifference
        {
            get { return this.fuelOnBoardDifferenceField; }
            set { this.fuelOnBoardDifferenceField = value; }
        }
        public WeightType LeakDetection
        {
            get { return this.leakDetectionField; }
            set { this.leakDetectionField = value; }
        }
        public WaypointTypeAircraftWeight AircraftWeight
        {
            get { return this.aircraftWeightField; }
            set { this.aircraftWeightField = value; }
        }
        public WeightType MinimumFuelOnBoard
        {
            get { return this.minimumFuelOnBoardField; }
            set { this.minimumFuelOnBoardField = value; }
        }
        [XmlArrayItem("Remark", IsNullable = false)]
        public RemarksTypeRemark[] Remarks
        {
            get { return this.remarksField; }
            set { this.remarksField = value; }
        }
        [XmlElement("Function")]
        public string[] Function
        {
            get { return this.functionField; }
            set { this.functionField = value; }
        }
        public WaypointTypeAirspace Airspace
        {
            get { return this.airspaceField; }
            set { this.airspaceField = value; }
        }
        [System.Xml.Serialization.XmlAnyElementAttribute()]
        public System.Xml.XmlElement Any
        {
            get { return this.anyField; }
            set { this.anyField = value; }
        }

        [XmlAttribute]
        public string waypointId
        {
            get { return this.waypointIdField; }
            set { this.waypointIdField = value; }
        }
        [XmlAttribute]
        public string waypointName
        {
            get { return this.waypointNameField; }
            set { this.waypointNameField = value; }
        }
        [XmlAttribute]
        public string countryICAOCode
        {
            get { return this.countryICAOCodeField; }
            set { this.countryICAOCodeField = value; }
        }

        [XmlAttribute]
        public string waypointLongName
        {
            get { return this.waypointLongNameField; }
            set { this.waypointLongNameField = value; }
        }

        [XmlAttribute(DataType = "nonNegativeInteger")]
        public string sequenceId
        {
            get { return this.sequenceIdField; }
            set { this.sequenceIdField = value; }
        }

        [XmlAttribute]
        public bool passed
        {
            get { return this.passedField; }
            set { this.passedField = value; }
        }
        [XmlIgnore]
        public bool passedSpecified
        {
            get { return this.passedFieldSpecified; }
            set { this.passedFieldSpecified = value; }
        }

        [XmlAttribute]
        public bool updateRequested
        {
            get { return this.updateRequestedField; }
            set { this.updateRequestedField = value; }
        }
        [XmlIgnore]
        public bool updateRequestedSpecified
        {
            get { return this.updateRequestedFieldSpecified; }
            set { this.updateRequestedFieldSpecified = value; }
        }
        [XmlAttribute]
        [DefaultValue(WaypointTypeCreationMethod.auto)]
        public WaypointTypeCreationMethod creationMethod
        {
            get { return this.creationMethodField; }
            set { this.creationMethodField = value; }
        }

        [XmlAttribute]
        public bool deleted
        {
            get { return this.deletedField; }
            set { this.deletedField = value; }
        }
        [XmlIgnore]
        public bool deletedSpecified
        {
            get { return this.deletedFieldSpecified; }
            set { this.deletedFieldSpecified = value; }
        }
    }
}
