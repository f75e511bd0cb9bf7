// The ARINC 633 (v1) schema types that the flight plan classes and the adapters use, in the
// generated style of ArincDataStructures.cs; each holds only the members that those files use.
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace SelnoTix.Domain.BelvaTo
{
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class M633Header
    {
        private System.DateTime timestampField;
        private string versionNumberField;

        [XmlAttribute]
        public System.DateTime timestamp
        {
            get { return this.timestampField; }
            set { this.timestampField = value; }
        }
        [XmlAttribute]
        public string versionNumber
        {
            get { return this.versionNumberField; }
            set { this.versionNumberField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class M633SupplementaryHeader
    {
        private FlightType flightField;
        private AircraftType aircraftField;

        public FlightType Flight
        {
            get { return this.flightField; }
            set { this.flightField = value; }
        }
        public AircraftType Aircraft
        {
            get { return this.aircraftField; }
            set { this.aircraftField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightType
    {
        private FlightIdentificationType flightIdentificationField;
        private AirportIdentificationType departureAirportField;
        private AirportIdentificationType arrivalAirportField;
        private System.DateTime flightOriginDateField;
        private System.DateTime scheduledTimeOfDepartureField;
        private bool scheduledTimeOfDepartureSpecifiedField;

        public FlightIdentificationType FlightIdentification
        {
            get { return this.flightIdentificationField; }
            set { this.flightIdentificationField = value; }
        }
        public AirportIdentificationType DepartureAirport
        {
            get { return this.departureAirportField; }
            set { this.departureAirportField = value; }
        }
        public AirportIdentificationType ArrivalAirport
        {
            get { return this.arrivalAirportField; }
            set { this.arrivalAirportField = value; }
        }
        [XmlAttribute(DataType = "date")]
        public System.DateTime flightOriginDate
        {
            get { return this.flightOriginDateField; }
            set { this.flightOriginDateField = value; }
        }
        [XmlAttribute]
        public System.DateTime scheduledTimeOfDeparture
        {
            get { return this.scheduledTimeOfDepartureField; }
            set { this.scheduledTimeOfDepartureField = value; }
        }
        [XmlIgnore]
        public bool scheduledTimeOfDepartureSpecified
        {
            get { return this.scheduledTimeOfDepartureSpecifiedField; }
            set { this.scheduledTimeOfDepartureSpecifiedField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightIdentificationType
    {
        private object[] itemsField;

        [XmlElement("FlightIdentifier", typeof(string))]
        public object[] Items
        {
            get { return this.itemsField; }
            set { this.itemsField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AircraftType
    {
        private AircraftTypeAircraftModel aircraftModelField;
        private string aircraftRegistrationField;
        private string aircraftIdentifierField;

        public AircraftTypeAircraftModel AircraftModel
        {
            get { return this.aircraftModelField; }
            set { this.aircraftModelField = value; }
        }
        [XmlAttribute]
        public string aircraftRegistration
        {
            get { return this.aircraftRegistrationField; }
            set { this.aircraftRegistrationField = value; }
        }
        [XmlAttribute]
        public string aircraftIdentifier
        {
            get { return this.aircraftIdentifierField; }
            set { this.aircraftIdentifierField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AircraftTypeAircraftModel
    {
        private string aircraftICAOTypeField;

        public string AircraftICAOType
        {
            get { return this.aircraftICAOTypeField; }
            set { this.aircraftICAOTypeField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AirportIdentificationType
    {
        private string[] itemsField;
        private ItemsChoiceType[] itemsElementNameField;
        private string airportFunctionField;
        private string airportNameField;

        [XmlElement("AirportIATACode", typeof(string))]
        [XmlElement("AirportICAOCode", typeof(string))]
        [XmlChoiceIdentifier("ItemsElementName")]
        public string[] Items
        {
            get { return this.itemsField; }
            set { this.itemsField = value; }
        }
        [XmlElement("ItemsElementName")]
        [XmlIgnore]
        public ItemsChoiceType[] ItemsElementName
        {
            get { return this.itemsElementNameField; }
            set { this.itemsElementNameField = value; }
        }
        [XmlAttribute]
        public string airportFunction
        {
            get { return this.airportFunctionField; }
            set { this.airportFunctionField = value; }
        }
        [XmlAttribute]
        public string airportName
        {
            get { return this.airportNameField; }
            set { this.airportNameField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightPlanETOPSSummaryCriticalPositionSuitableAirportAirport : AirportIdentificationType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AltitudeType
    {
        private AltitudeTypeValue valueField;
        private AltitudeTypeCorrectedValue correctedValueField;

        public AltitudeTypeValue Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public AltitudeTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AltitudeTypeValue
    {
        private altitudeUnitType unitField;
        private string[] textField;
        public AltitudeTypeValue()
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
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AltitudeBasicType
    {
        private AltitudeType estimatedAltitudeField;
        private AltitudeType actualAltitudeField;

        public AltitudeType EstimatedAltitude
        {
            get { return this.estimatedAltitudeField; }
            set { this.estimatedAltitudeField = value; }
        }
        public AltitudeType ActualAltitude
        {
            get { return this.actualAltitudeField; }
            set { this.actualAltitudeField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DirectionType
    {
        private DirectionTypeValue valueField;
        private DirectionTypeCorrectedValue correctedValueField;

        public DirectionTypeValue Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public DirectionTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DirectionTypeValue
    {
        private directionUnitType unitField;
        private DirectionTypeValueType typeField;
        private string[] textField;
        public DirectionTypeValue()
        {
            this.unitField = directionUnitType.deg;
        }

        [XmlAttribute]
        [DefaultValue(directionUnitType.deg)]
        public directionUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
        }
        [XmlAttribute]
        public DirectionTypeValueType type
        {
            get { return this.typeField; }
            set { this.typeField = value; }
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
    public class DirectionTypeCorrectedValue
    {
        private directionUnitType unitField;
        private DirectionTypeValueType typeField;
        private string sourceField;
        private float valueField;
        public DirectionTypeCorrectedValue()
        {
            this.unitField = directionUnitType.deg;
        }

        [XmlAttribute]
        [DefaultValue(directionUnitType.deg)]
        public directionUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
        }
        [XmlAttribute]
        public DirectionTypeValueType type
        {
            get { return this.typeField; }
            set { this.typeField = value; }
        }
        [XmlAttribute]
        public string source
        {
            get { return this.sourceField; }
            set { this.sourceField = value; }
        }
        [XmlText]
        public float Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DistanceType
    {
        private DistanceTypeValue valueField;
        private DistanceTypeCorrectedValue correctedValueField;

        public DistanceTypeValue Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public DistanceTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DistanceTypeValue
    {
        private distanceUnitType unitField;
        private float valueField;
        public DistanceTypeValue()
        {
            this.unitField = distanceUnitType.NM;
        }

        [XmlAttribute]
        [DefaultValue(distanceUnitType.NM)]
        public distanceUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
        }
        [XmlText]
        public float Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DistanceTypeCorrectedValue
    {
        private distanceUnitType unitField;
        private string sourceField;
        private float valueField;
        public DistanceTypeCorrectedValue()
        {
            this.unitField = distanceUnitType.NM;
        }

        [XmlAttribute]
        [DefaultValue(distanceUnitType.NM)]
        public distanceUnitType unit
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
        public float Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DurationTypeCorrectedValue
    {
        private string sourceField;
        private string[] textField;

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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class DurationBasicType
    {
        private DurationType estimatedTimeField;
        private DurationType actualTimeField;

        public DurationType EstimatedTime
        {
            get { return this.estimatedTimeField; }
            set { this.estimatedTimeField = value; }
        }
        public DurationType ActualTime
        {
            get { return this.actualTimeField; }
            set { this.actualTimeField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlowType
    {
        private FlowTypeValue valueField;
        private FlowTypeCorrectedValue correctedValueField;

        public FlowTypeValue Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public FlowTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlowTypeValue
    {
        private flowUnitType unitField;
        private string[] textField;
        public FlowTypeValue()
        {
            this.unitField = flowUnitType.kgh;
        }

        [XmlAttribute]
        [DefaultValue(flowUnitType.kgh)]
        public flowUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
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
    public class FlowTypeCorrectedValue
    {
        private flowUnitType unitField;
        private string sourceField;
        private string[] textField;
        public FlowTypeCorrectedValue()
        {
            this.unitField = flowUnitType.kgh;
        }

        [XmlAttribute]
        [DefaultValue(flowUnitType.kgh)]
        public flowUnitType unit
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class MachNumberBasicType
    {
        private MachNumberType estimatedMachNumberField;
        private MachNumberType actualMachNumberField;

        public MachNumberType EstimatedMachNumber
        {
            get { return this.estimatedMachNumberField; }
            set { this.estimatedMachNumberField = value; }
        }
        public MachNumberType ActualMachNumber
        {
            get { return this.actualMachNumberField; }
            set { this.actualMachNumberField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SpeedType
    {
        private SpeedTypeValue valueField;
        private SpeedTypeCorrectedValue correctedValueField;

        public SpeedTypeValue Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public SpeedTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SpeedTypeValue
    {
        private speedUnitType unitField;
        private string[] textField;
        public SpeedTypeValue()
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
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SpeedBasicType
    {
        private SpeedType estimatedSpeedField;
        private SpeedType actualSpeedField;

        public SpeedType EstimatedSpeed
        {
            get { return this.estimatedSpeedField; }
            set { this.estimatedSpeedField = value; }
        }
        public SpeedType ActualSpeed
        {
            get { return this.actualSpeedField; }
            set { this.actualSpeedField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SpeedProcedureType
    {
        private CostIndexType costIndexField;
        private MachNumberType machNumberField;
        private SpeedType indicatedAirSpeedField;
        private SpeedType trueAirSpeedField;
        private string[] textField;
        private string procedureField;

        public CostIndexType CostIndex
        {
            get { return this.costIndexField; }
            set { this.costIndexField = value; }
        }
        public MachNumberType MachNumber
        {
            get { return this.machNumberField; }
            set { this.machNumberField = value; }
        }
        public SpeedType IndicatedAirSpeed
        {
            get { return this.indicatedAirSpeedField; }
            set { this.indicatedAirSpeedField = value; }
        }
        public SpeedType TrueAirSpeed
        {
            get { return this.trueAirSpeedField; }
            set { this.trueAirSpeedField = value; }
        }
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
        [XmlAttribute]
        public string procedure
        {
            get { return this.procedureField; }
            set { this.procedureField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class CostIndexType
    {
        private string valueField;
        private string correctedValueField;

        [XmlElement(DataType = "nonNegativeInteger")]
        public string Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        [XmlElement(DataType = "nonNegativeInteger")]
        public string CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TemperatureType
    {
        private TemperatureTypeValue valueField;
        private TemperatureTypeCorrectedValue correctedValueField;

        public TemperatureTypeValue Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public TemperatureTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TemperatureTypeValue
    {
        private temperatureUnitType unitField;
        private string[] textField;
        public TemperatureTypeValue()
        {
            this.unitField = temperatureUnitType.C;
        }

        [XmlAttribute]
        [DefaultValue(temperatureUnitType.C)]
        public temperatureUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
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
    public class TemperatureTypeCorrectedValue
    {
        private temperatureUnitType unitField;
        private string sourceField;
        private float valueField;
        public TemperatureTypeCorrectedValue()
        {
            this.unitField = temperatureUnitType.C;
        }

        [XmlAttribute]
        [DefaultValue(temperatureUnitType.C)]
        public temperatureUnitType unit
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
        public float Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TimeType
    {
        private System.DateTime valueField;
        private TimeTypeCorrectedValue correctedValueField;

        public System.DateTime Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public TimeTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TimeTypeCorrectedValue
    {
        private string sourceField;
        private string[] textField;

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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TimeBasicType
    {
        private TimeType estimatedTimeField;
        private TimeType actualTimeField;

        public TimeType EstimatedTime
        {
            get { return this.estimatedTimeField; }
            set { this.estimatedTimeField = value; }
        }
        public TimeType ActualTime
        {
            get { return this.actualTimeField; }
            set { this.actualTimeField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WeightType
    {
        private WeightTypeValue valueField;
        private WeightTypeCorrectedValue correctedValueField;

        public WeightTypeValue Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
        public WeightTypeCorrectedValue CorrectedValue
        {
            get { return this.correctedValueField; }
            set { this.correctedValueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WeightTypeValue
    {
        private weightUnitType unitField;
        private string[] textField;
        public WeightTypeValue()
        {
            this.unitField = weightUnitType.kg;
        }

        [XmlAttribute]
        [DefaultValue(weightUnitType.kg)]
        public weightUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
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
    public class WeightTypeCorrectedValue
    {
        private weightUnitType unitField;
        private string sourceField;
        private string[] textField;
        public WeightTypeCorrectedValue()
        {
            this.unitField = weightUnitType.kg;
        }

        [XmlAttribute]
        [DefaultValue(weightUnitType.kg)]
        public weightUnitType unit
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WindType
    {
        private DirectionType directionField;
        private SpeedType speedField;

        public DirectionType Direction
        {
            get { return this.directionField; }
            set { this.directionField = value; }
        }
        public SpeedType Speed
        {
            get { return this.speedField; }
            set { this.speedField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TextType
    {
        private TextTypeParagraph[] paragraphField;

        [XmlElement("Paragraph")]
        public TextTypeParagraph[] Paragraph
        {
            get { return this.paragraphField; }
            set { this.paragraphField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TextTypeParagraph
    {
        private string sequenceField;
        private string textField;

        [XmlAttribute(DataType = "nonNegativeInteger")]
        public string sequence
        {
            get { return this.sequenceField; }
            set { this.sequenceField = value; }
        }
        [XmlText]
        public string Text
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
    public class RemarksTypeRemark
    {
        private TextTypeParagraph[] paragraphField;
        private string remarkTypeField;

        [XmlElement("Paragraph")]
        public TextTypeParagraph[] Paragraph
        {
            get { return this.paragraphField; }
            set { this.paragraphField = value; }
        }
        [XmlAttribute]
        public string remarkType
        {
            get { return this.remarkTypeField; }
            set { this.remarkTypeField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Tracks
    {
        private DirectionType[] outboundTrackField;
        private DirectionType[] segmentTrackField;
        private DirectionType[] inboundTrackField;

        [XmlElement("OutboundTrack")]
        public DirectionType[] OutboundTrack
        {
            get { return this.outboundTrackField; }
            set { this.outboundTrackField = value; }
        }
        [XmlElement("SegmentTrack")]
        public DirectionType[] SegmentTrack
        {
            get { return this.segmentTrackField; }
            set { this.segmentTrackField = value; }
        }
        [XmlElement("InboundTrack")]
        public DirectionType[] InboundTrack
        {
            get { return this.inboundTrackField; }
            set { this.inboundTrackField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeAircraftWeight
    {
        private WeightType estimatedWeightField;
        private WeightType actualWeightField;

        public WeightType EstimatedWeight
        {
            get { return this.estimatedWeightField; }
            set { this.estimatedWeightField = value; }
        }
        public WeightType ActualWeight
        {
            get { return this.actualWeightField; }
            set { this.actualWeightField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeBurnOff
    {
        private WeightType estimatedWeightField;
        private WeightType actualWeightField;

        public WeightType EstimatedWeight
        {
            get { return this.estimatedWeightField; }
            set { this.estimatedWeightField = value; }
        }
        public WeightType ActualWeight
        {
            get { return this.actualWeightField; }
            set { this.actualWeightField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeCumulatedBurnOff
    {
        private WeightType estimatedWeightField;
        private WeightType actualWeightField;

        public WeightType EstimatedWeight
        {
            get { return this.estimatedWeightField; }
            set { this.estimatedWeightField = value; }
        }
        public WeightType ActualWeight
        {
            get { return this.actualWeightField; }
            set { this.actualWeightField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeFuelOnBoard
    {
        private WeightType estimatedWeightField;
        private WeightType actualWeightField;

        public WeightType EstimatedWeight
        {
            get { return this.estimatedWeightField; }
            set { this.estimatedWeightField = value; }
        }
        public WeightType ActualWeight
        {
            get { return this.actualWeightField; }
            set { this.actualWeightField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeAirspace
    {
        private string airspaceNameField;
        private float[] radioFrequencyField;
        private string airspaceICAOCodeField;

        public string AirspaceName
        {
            get { return this.airspaceNameField; }
            set { this.airspaceNameField = value; }
        }
        [XmlElement("RadioFrequency")]
        public float[] RadioFrequency
        {
            get { return this.radioFrequencyField; }
            set { this.radioFrequencyField = value; }
        }
        [XmlAttribute]
        public string airspaceICAOCode
        {
            get { return this.airspaceICAOCodeField; }
            set { this.airspaceICAOCodeField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeAirway
    {
        private string typeField;
        private string valueField;

        [XmlAttribute]
        public string type
        {
            get { return this.typeField; }
            set { this.typeField = value; }
        }
        [XmlText]
        public string Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeCoordinates
    {
        private float latitudeField;
        private float longitudeField;
        private string valueField;

        [XmlAttribute]
        public float latitude
        {
            get { return this.latitudeField; }
            set { this.latitudeField = value; }
        }
        [XmlAttribute]
        public float longitude
        {
            get { return this.longitudeField; }
            set { this.longitudeField = value; }
        }
        [XmlText]
        public string Value
        {
            get { return this.valueField; }
            set { this.valueField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeSegmentShearRate
    {
        private SpeedType segmentVerticalWindChangeField;
        private WaypointTypeSegmentShearRateAltitudeDifference altitudeDifferenceField;

        public SpeedType SegmentVerticalWindChange
        {
            get { return this.segmentVerticalWindChangeField; }
            set { this.segmentVerticalWindChangeField = value; }
        }
        public WaypointTypeSegmentShearRateAltitudeDifference AltitudeDifference
        {
            get { return this.altitudeDifferenceField; }
            set { this.altitudeDifferenceField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WaypointTypeSegmentShearRateAltitudeDifference
    {
        private altitudeUnitType unitField;
        private string[] textField;

        [XmlAttribute]
        public altitudeUnitType unit
        {
            get { return this.unitField; }
            set { this.unitField = value; }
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
    public class Waypoints
    {
        private WaypointType[] waypointField;
        private System.Xml.XmlElement anyField;

        [XmlElement("Waypoint")]
        public WaypointType[] Waypoint
        {
            get { return this.waypointField; }
            set { this.waypointField = value; }
        }
        [XmlAnyElement]
        public System.Xml.XmlElement Any
        {
            get { return this.anyField; }
            set { this.anyField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class AlternateRoute
    {
        private AirportIdentificationType airportField;
        private RouteInformation routeInformationField;
        private Waypoints waypointsField;
        private System.Xml.XmlElement anyField;
        private string statusField;

        public AirportIdentificationType Airport
        {
            get { return this.airportField; }
            set { this.airportField = value; }
        }
        public RouteInformation RouteInformation
        {
            get { return this.routeInformationField; }
            set { this.routeInformationField = value; }
        }
        public Waypoints Waypoints
        {
            get { return this.waypointsField; }
            set { this.waypointsField = value; }
        }
        [XmlAnyElement]
        public System.Xml.XmlElement Any
        {
            get { return this.anyField; }
            set { this.anyField = value; }
        }
        [XmlAttribute]
        public string Status
        {
            get { return this.statusField; }
            set { this.statusField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class RouteInformation
    {
        private WindType averageWindField;
        private SpeedType averageWindComponentField;
        private TemperatureType averageTemperatureField;
        private TemperatureType averageISADeviationField;
        private AltitudeType initialAltitudeField;
        private SpeedProcedureType climbProcedureField;
        private SpeedProcedureType cruiseProcedureField;
        private SpeedProcedureType descentProcedureField;
        private string routeDescriptionField;
        private DistanceType groundDistanceField;
        private DistanceType airDistanceField;
        private DistanceType greatCircleDistanceField;
        private string routeNameField;
        private string fMSRouteNameField;
        private string optimizationField;

        public WindType AverageWind
        {
            get { return this.averageWindField; }
            set { this.averageWindField = value; }
        }
        public SpeedType AverageWindComponent
        {
            get { return this.averageWindComponentField; }
            set { this.averageWindComponentField = value; }
        }
        public TemperatureType AverageTemperature
        {
            get { return this.averageTemperatureField; }
            set { this.averageTemperatureField = value; }
        }
        public TemperatureType AverageISADeviation
        {
            get { return this.averageISADeviationField; }
            set { this.averageISADeviationField = value; }
        }
        public AltitudeType InitialAltitude
        {
            get { return this.initialAltitudeField; }
            set { this.initialAltitudeField = value; }
        }
        public SpeedProcedureType ClimbProcedure
        {
            get { return this.climbProcedureField; }
            set { this.climbProcedureField = value; }
        }
        public SpeedProcedureType CruiseProcedure
        {
            get { return this.cruiseProcedureField; }
            set { this.cruiseProcedureField = value; }
        }
        public SpeedProcedureType DescentProcedure
        {
            get { return this.descentProcedureField; }
            set { this.descentProcedureField = value; }
        }
        public string RouteDescription
        {
            get { return this.routeDescriptionField; }
            set { this.routeDescriptionField = value; }
        }
        public DistanceType GroundDistance
        {
            get { return this.groundDistanceField; }
            set { this.groundDistanceField = value; }
        }
        public DistanceType AirDistance
        {
            get { return this.airDistanceField; }
            set { this.airDistanceField = value; }
        }
        public DistanceType GreatCircleDistance
        {
            get { return this.greatCircleDistanceField; }
            set { this.greatCircleDistanceField = value; }
        }
        [XmlAttribute]
        public string routeName
        {
            get { return this.routeNameField; }
            set { this.routeNameField = value; }
        }
        [XmlAttribute]
        public string fMSRouteName
        {
            get { return this.fMSRouteNameField; }
            set { this.fMSRouteNameField = value; }
        }
        [XmlAttribute]
        public string optimization
        {
            get { return this.optimizationField; }
            set { this.optimizationField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightPlanAirportDataSuitablePeriod
    {
        private System.DateTime fromField;
        private System.DateTime untilField;

        [XmlAttribute]
        public System.DateTime @from
        {
            get { return this.fromField; }
            set { this.fromField = value; }
        }
        [XmlAttribute]
        public System.DateTime until
        {
            get { return this.untilField; }
            set { this.untilField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightPlanAirportDataTerminalProcedure
    {
        private string procedureTypeField;
        private string[] textField;

        [XmlAttribute]
        public string procedureType
        {
            get { return this.procedureTypeField; }
            set { this.procedureTypeField = value; }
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
    public class FlightPlanHeaderAuthorInformation
    {
        private FlightPlanHeaderAuthorInformationAuthorName authorNameField;
        private FlightPlanHeaderAuthorInformationAuthorContact authorContactField;

        public FlightPlanHeaderAuthorInformationAuthorName AuthorName
        {
            get { return this.authorNameField; }
            set { this.authorNameField = value; }
        }
        public FlightPlanHeaderAuthorInformationAuthorContact AuthorContact
        {
            get { return this.authorContactField; }
            set { this.authorContactField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightPlanHeaderAuthorInformationAuthorName
    {
        private string authorTypeField;
        private string[] textField;

        [XmlAttribute]
        public string authorType
        {
            get { return this.authorTypeField; }
            set { this.authorTypeField = value; }
        }
        [XmlText]
        public string[] Text
        {
            get { return this.textField; }
            set { this.textField = value; }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FuelHeaderLineBasicType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FuelHeaderLineAirportType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FuelHeaderLineBlockType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FuelHeaderLineContingencyType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FuelHeaderLineReasonType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WeightHeaderLineBasicType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class WeightHeaderLineLimitedType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class VolumeType
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FuelHeaderAdjustments
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FuelHeaderPossibleExtraFuelMaximumFuelWeight
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightPlanSummaryEngineFuel
    {
    }

    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlightPlanTankeringInfoTankeringProfit
    {
    }
}
