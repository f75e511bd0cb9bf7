using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml.Serialization;

namespace SelnoTix.Domain.BelvaTo {
  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThroughAttribute()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanETOPSSummaryCriticalPosition {
    private string positionNameField;

    private FlightPlanETOPSSummaryCriticalPositionCoordinates coordinatesField;

    private DurationType criticalTimeField;

    private WeightType fuelOnBoardField;

    private FlightConditionsType conditionField;

    private bool conditionFieldSpecified;

    private FlightPlanETOPSSummaryCriticalPositionSuitableAirport[] suitableAirportField;

    private System.Xml.XmlElement anyField;

    private string sequenceIdField;

    private string criticalPositionTypeField;

    /// <remarks/>
    public string PositionName {
      get {
        return this.positionNameField;
      }
      set {
        this.positionNameField = value;
      }
    }

    /// <remarks/>
    public FlightPlanETOPSSummaryCriticalPositionCoordinates Coordinates {
      get {
        return this.coordinatesField;
      }
      set {
        this.coordinatesField = value;
      }
    }

    /// <remarks/>
    public DurationType CriticalTime {
      get {
        return this.criticalTimeField;
      }
      set {
        this.criticalTimeField = value;
      }
    }

    /// <remarks/>
    public WeightType FuelOnBoard {
      get {
        return this.fuelOnBoardField;
      }
      set {
        this.fuelOnBoardField = value;
      }
    }

    /// <remarks/>
    public FlightConditionsType Condition {
      get {
        return this.conditionField;
      }
      set {
        this.conditionField = value;
      }
    }

    /// <remarks/>
    [XmlIgnoreAttribute()]
    public bool ConditionSpecified {
      get {
        return this.conditionFieldSpecified;
      }
      set {
        this.conditionFieldSpecified = value;
      }
    }

    /// <remarks/>
    [XmlElementAttribute("SuitableAirport")]
    public FlightPlanETOPSSummaryCriticalPositionSuitableAirport[] SuitableAirport {
      get {
        return this.suitableAirportField;
      }
      set {
        this.suitableAirportField = value;
      }
    }

    /// <remarks/>
    [XmlAnyElementAttribute()]
    public System.Xml.XmlElement Any {
      get {
        return this.anyField;
      }
      set {
        this.anyField = value;
      }
    }

    /// <remarks/>
    [XmlAttributeAttribute(DataType = "nonNegativeInteger")]
    public string sequenceId {
      get {
        return this.sequenceIdField;
      }
      set {
        this.sequenceIdField = value;
      }
    }

    /// <remarks/>
    [XmlAttributeAttribute()]
    public string criticalPositionType {
      get {
        return this.criticalPositionTypeField;
      }
      set {
        this.criticalPositionTypeField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanETOPSSummaryCriticalPositionCoordinates {
    private float latitudeField;

    private float longitudeField;

    private string[] textField;

    /// <remarks/>
    [XmlAttributeAttribute()]
    public float latitude {
      get {
        return this.latitudeField;
      }
      set {
        this.latitudeField = value;
      }
    }

    /// <remarks/>
    [XmlAttributeAttribute()]
    public float longitude {
      get {
        return this.longitudeField;
      }
      set {
        this.longitudeField = value;
      }
    }

    /// <remarks/>
    [XmlTextAttribute()]
    public string[] Text {
      get {
        return this.textField;
      }
      set {
        this.textField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanETOPSSummaryCriticalPositionSuitableAirport {
    private FlightPlanETOPSSummaryCriticalPositionSuitableAirportAirport airportField;

    private DurationType remainingFlightTimeField;

    private DistanceType remainingAirDistanceField;

    private DistanceType remainingGroundDistanceField;

    private AltitudeType altitudeField;

    private AltitudeType minimumSafeAltitudeField;

    private WeightType tripFuelField;

    private WeightType finalReserveField;

    private WeightType icingConditionFuelField;

    private WeightType criticalFuelField;

    private SpeedProcedureType cruiseProcedureField;

    private WindType averageWindField;

    private SpeedType averageWindComponentField;

    private TemperatureType averageTemperatureField;

    private TemperatureType averageISADeviationField;

    private Tracks tracksField;

    private System.Xml.XmlElement anyField;

    /// <remarks/>
    public FlightPlanETOPSSummaryCriticalPositionSuitableAirportAirport Airport {
      get {
        return this.airportField;
      }
      set {
        this.airportField = value;
      }
    }

    /// <remarks/>
    public DurationType RemainingFlightTime {
      get {
        return this.remainingFlightTimeField;
      }
      set {
        this.remainingFlightTimeField = value;
      }
    }

    /// <remarks/>
    public DistanceType RemainingAirDistance {
      get {
        return this.remainingAirDistanceField;
      }
      set {
        this.remainingAirDistanceField = value;
      }
    }

    /// <remarks/>
    public DistanceType RemainingGroundDistance {
      get {
        return this.remainingGroundDistanceField;
      }
      set {
        this.remainingGroundDistanceField = value;
      }
    }

    /// <remarks/>
    public AltitudeType Altitude {
      get {
        return this.altitudeField;
      }
      set {
        this.altitudeField = value;
      }
    }

    /// <remarks/>
    public AltitudeType MinimumSafeAltitude {
      get {
        return this.minimumSafeAltitudeField;
      }
      set {
        this.minimumSafeAltitudeField = value;
      }
    }

    /// <remarks/>
    public WeightType TripFuel {
      get {
        return this.tripFuelField;
      }
      set {
        this.tripFuelField = value;
      }
    }

    /// <remarks/>
    public WeightType FinalReserve {
      get {
        return this.finalReserveField;
      }
      set {
        this.finalReserveField = value;
      }
    }

    /// <remarks/>
    public WeightType IcingConditionFuel {
      get {
        return this.icingConditionFuelField;
      }
      set {
        this.icingConditionFuelField = value;
      }
    }

    /// <remarks/>
    public WeightType CriticalFuel {
      get {
        return this.criticalFuelField;
      }
      set {
        this.criticalFuelField = value;
      }
    }

    /// <remarks/>
    public SpeedProcedureType CruiseProcedure {
      get {
        return this.cruiseProcedureField;
      }
      set {
        this.cruiseProcedureField = value;
      }
    }

    /// <remarks/>
    public WindType AverageWind {
      get {
        return this.averageWindField;
      }
      set {
        this.averageWindField = value;
      }
    }

    /// <remarks/>
    public SpeedType AverageWindComponent {
      get {
        return this.averageWindComponentField;
      }
      set {
        this.averageWindComponentField = value;
      }
    }

    /// <remarks/>
    public TemperatureType AverageTemperature {
      get {
        return this.averageTemperatureField;
      }
      set {
        this.averageTemperatureField = value;
      }
    }

    /// <remarks/>
    public TemperatureType AverageISADeviation {
      get {
        return this.averageISADeviationField;
      }
      set {
        this.averageISADeviationField = value;
      }
    }

    /// <remarks/>
    public Tracks Tracks {
      get {
        return this.tracksField;
      }
      set {
        this.tracksField = value;
      }
    }

    /// <remarks/>
    [XmlAnyElementAttribute()]
    public System.Xml.XmlElement Any {
      get {
        return this.anyField;
      }
      set {
        this.anyField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanAirportData {
    private AirportIdentificationType airportField;

    private string plannedRunwayField;

    private FlightPlanAirportDataTerminalProcedure[] terminalProcedureField;

    private FlightPlanAirportDataSuitablePeriod suitablePeriodField;

    private System.Xml.XmlElement anyField;

    /// <remarks/>
    public AirportIdentificationType Airport {
      get {
        return this.airportField;
      }
      set {
        this.airportField = value;
      }
    }

    /// <remarks/>
    public string PlannedRunway {
      get {
        return this.plannedRunwayField;
      }
      set {
        this.plannedRunwayField = value;
      }
    }

    /// <remarks/>
    [XmlElementAttribute("TerminalProcedure")]
    public FlightPlanAirportDataTerminalProcedure[] TerminalProcedure {
      get {
        return this.terminalProcedureField;
      }
      set {
        this.terminalProcedureField = value;
      }
    }

    /// <remarks/>
    public FlightPlanAirportDataSuitablePeriod SuitablePeriod {
      get {
        return this.suitablePeriodField;
      }
      set {
        this.suitablePeriodField = value;
      }
    }

    /// <remarks/>
    [XmlAnyElementAttribute()]
    public System.Xml.XmlElement Any {
      get {
        return this.anyField;
      }
      set {
        this.anyField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanContingencySavingHeader {
    private FuelHeader fuelHeaderField;

    private Waypoints waypointsField;

    private AlternateRoute[] alternateRouteField;

    private System.Xml.XmlElement anyField;

    /// <remarks/>
    public FuelHeader FuelHeader {
      get {
        return this.fuelHeaderField;
      }
      set {
        this.fuelHeaderField = value;
      }
    }

    /// <remarks/>
    public Waypoints Waypoints {
      get {
        return this.waypointsField;
      }
      set {
        this.waypointsField = value;
      }
    }

    /// <remarks/>
    [XmlElementAttribute("AlternateRoute")]
    public AlternateRoute[] AlternateRoute {
      get {
        return this.alternateRouteField;
      }
      set {
        this.alternateRouteField = value;
      }
    }

    /// <remarks/>
    [XmlAnyElementAttribute()]
    public System.Xml.XmlElement Any {
      get {
        return this.anyField;
      }
      set {
        this.anyField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanFuelStatistic {
    private string analysedFuelCategoryField;

    private string numberOfConsideredFlightsField;

    private FlightPlanFuelStatisticAnalysedFuelValue[] analysedFuelValueField;

    private TextTypeParagraph[] remarkField;

    private System.Xml.XmlElement anyField;

    /// <remarks/>
    public string AnalysedFuelCategory {
      get {
        return this.analysedFuelCategoryField;
      }
      set {
        this.analysedFuelCategoryField = value;
      }
    }

    /// <remarks/>
    [XmlElementAttribute(DataType = "nonNegativeInteger")]
    public string NumberOfConsideredFlights {
      get {
        return this.numberOfConsideredFlightsField;
      }
      set {
        this.numberOfConsideredFlightsField = value;
      }
    }

    /// <remarks/>
    [XmlElementAttribute("AnalysedFuelValue")]
    public FlightPlanFuelStatisticAnalysedFuelValue[] AnalysedFuelValue {
      get {
        return this.analysedFuelValueField;
      }
      set {
        this.analysedFuelValueField = value;
      }
    }

    /// <remarks/>
    [XmlArrayItem("Paragraph", IsNullable = false)]
    public TextTypeParagraph[] Remark {
      get {
        return this.remarkField;
      }
      set {
        this.remarkField = value;
      }
    }

    /// <remarks/>
    [XmlAnyElementAttribute()]
    public System.Xml.XmlElement Any {
      get {
        return this.anyField;
      }
      set {
        this.anyField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanFuelStatisticAnalysedFuelValue {
    private weightUnitType unitField;

    private string analysedFuelTextField;

    private string elapsedTimeField;

    private string[] textField;

    /// <remarks/>
    public FlightPlanFuelStatisticAnalysedFuelValue() {
      this.unitField = weightUnitType.kg;
    }

    /// <remarks/>
    [XmlAttributeAttribute()]
    [DefaultValueAttribute(weightUnitType.kg)]
    public weightUnitType unit {
      get {
        return this.unitField;
      }
      set {
        this.unitField = value;
      }
    }

    /// <remarks/>
    [XmlAttributeAttribute()]
    public string analysedFuelText {
      get {
        return this.analysedFuelTextField;
      }
      set {
        this.analysedFuelTextField = value;
      }
    }

    /// <remarks/>
    [XmlAttributeAttribute(DataType = "duration")]
    public string elapsedTime {
      get {
        return this.elapsedTimeField;
      }
      set {
        this.elapsedTimeField = value;
      }
    }

    /// <remarks/>
    [XmlTextAttribute()]
    public string[] Text {
      get {
        return this.textField;
      }
      set {
        this.textField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanTankeringInfo {
    private FlightPlanTankeringInfoTankeringAdvice tankeringAdviceField;

    private WeightType tankeringWeightField;

    private FlightPlanTankeringInfoTankeringProfit tankeringProfitField;

    private System.Xml.XmlElement anyField;

    /// <remarks/>
    public FlightPlanTankeringInfoTankeringAdvice TankeringAdvice {
      get {
        return this.tankeringAdviceField;
      }
      set {
        this.tankeringAdviceField = value;
      }
    }

    /// <remarks/>
    public WeightType TankeringWeight {
      get {
        return this.tankeringWeightField;
      }
      set {
        this.tankeringWeightField = value;
      }
    }

    /// <remarks/>
    public FlightPlanTankeringInfoTankeringProfit TankeringProfit {
      get {
        return this.tankeringProfitField;
      }
      set {
        this.tankeringProfitField = value;
      }
    }

    /// <remarks/>
    [XmlAnyElementAttribute()]
    public System.Xml.XmlElement Any {
      get {
        return this.anyField;
      }
      set {
        this.anyField = value;
      }
    }
  }

  /// <remarks/>
  [GeneratedCodeAttribute("xsd", "4.0.30319.33440")]
  [SerializableAttribute()]
  [DebuggerStepThrough()]
  [DesignerCategoryAttribute("code")]
  [XmlType(AnonymousType = true, Namespace = "http://aeec.aviation-ia.net/633")]
  public class FlightPlanTankeringInfoTankeringAdvice {
    private TextTypeParagraph[] remarkField;

    private string[] textField;

    private string reasonField;

    private string priorityField;

    /// <remarks/>
    [XmlArrayItem("Paragraph", IsNullable = false)]
    public TextTypeParagraph[] Remark {
      get {
        return this.remarkField;
      }
      set {
        this.remarkField = value;
      }
    }

    /// <remarks/>
    [XmlTextAttribute()]
    public string[] Text {
      get {
        return this.textField;
      }
      set {
        this.textField = value;
      }
    }

    /// <remarks/>
    [XmlAttributeAttribute()]
    public string reason {
      get {
        return this.reasonField;
      }
      set {
        this.reasonField = value;
      }
    }

    /// <remarks/>
    [XmlAttributeAttribute()]
    public string priority {
      get {
        return this.priorityField;
      }
      set {
        this.priorityField = value;
      }
    }
  }
}
