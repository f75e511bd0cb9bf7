namespace SelnoTix.Domain.ASRWAnalysis.APGServiceProxy
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class CustomerProfile
    {
        
        private string user_TokenField;
        
        private string user_NameField;
        
        private string customerNameField;
        
        private string faxNumberField;
        
        private string emailAddressField;
        
        private string obstacle_TypeField;
        
        private bool includeINTXNnLAHSOField;
        
        private int perfTemperatureIncrementField;
        
        public string User_Token {
            get {
                return this.user_TokenField;
            }
            set {
                this.user_TokenField = value;
            }
        }
        
        public string User_Name {
            get {
                return this.user_NameField;
            }
            set {
                this.user_NameField = value;
            }
        }
        
        public string CustomerName {
            get {
                return this.customerNameField;
            }
            set {
                this.customerNameField = value;
            }
        }
        
        public string FaxNumber {
            get {
                return this.faxNumberField;
            }
            set {
                this.faxNumberField = value;
            }
        }
        
        public string EmailAddress {
            get {
                return this.emailAddressField;
            }
            set {
                this.emailAddressField = value;
            }
        }
        
        public string Obstacle_Type {
            get {
                return this.obstacle_TypeField;
            }
            set {
                this.obstacle_TypeField = value;
            }
        }
        
        public bool IncludeINTXNnLAHSO {
            get {
                return this.includeINTXNnLAHSOField;
            }
            set {
                this.includeINTXNnLAHSOField = value;
            }
        }
        
        public int PerfTemperatureIncrement {
            get {
                return this.perfTemperatureIncrementField;
            }
            set {
                this.perfTemperatureIncrementField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class ProposedTrip
    {
        
        private string deptICAOField;
        
        private System.DateTime deptDateTimeField;
        
        private Conditions deptConditionsField;
        
        private string arrvICAOField;
        
        private Conditions arrvConditionsField;
        
        public string DeptICAO {
            get {
                return this.deptICAOField;
            }
            set {
                this.deptICAOField = value;
            }
        }
        
        public System.DateTime DeptDateTime {
            get {
                return this.deptDateTimeField;
            }
            set {
                this.deptDateTimeField = value;
            }
        }
        
        public Conditions DeptConditions {
            get {
                return this.deptConditionsField;
            }
            set {
                this.deptConditionsField = value;
            }
        }
        
        public string ArrvICAO {
            get {
                return this.arrvICAOField;
            }
            set {
                this.arrvICAOField = value;
            }
        }
        
        public Conditions ArrvConditions {
            get {
                return this.arrvConditionsField;
            }
            set {
                this.arrvConditionsField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class Conditions
    {
        
        private string mETARField;
        
        private string tAFField;
        
        private string pIREPSField;
        
        private System.DateTime mETARReportDateTimeField;
        
        private System.DateTime tAFReportDateTimeField;
        
        private string instCondField;
        
        private int windDirectionField;
        
        private int windSpeedField;
        
        private int tempCField;
        
        private double altimeterField;
        
        private string mETAR_WindField;
        
        private double headwindField;
        
        private double crosswindField;
        
        public string METAR {
            get {
                return this.mETARField;
            }
            set {
                this.mETARField = value;
            }
        }
        
        public string TAF {
            get {
                return this.tAFField;
            }
            set {
                this.tAFField = value;
            }
        }
        
        public string PIREPS {
            get {
                return this.pIREPSField;
            }
            set {
                this.pIREPSField = value;
            }
        }
        
        public System.DateTime METARReportDateTime {
            get {
                return this.mETARReportDateTimeField;
            }
            set {
                this.mETARReportDateTimeField = value;
            }
        }
        
        public System.DateTime TAFReportDateTime {
            get {
                return this.tAFReportDateTimeField;
            }
            set {
                this.tAFReportDateTimeField = value;
            }
        }
        
        public string InstCond {
            get {
                return this.instCondField;
            }
            set {
                this.instCondField = value;
            }
        }
        
        public int WindDirection {
            get {
                return this.windDirectionField;
            }
            set {
                this.windDirectionField = value;
            }
        }
        
        public int WindSpeed {
            get {
                return this.windSpeedField;
            }
            set {
                this.windSpeedField = value;
            }
        }
        
        public int TempC {
            get {
                return this.tempCField;
            }
            set {
                this.tempCField = value;
            }
        }
        
        public double Altimeter {
            get {
                return this.altimeterField;
            }
            set {
                this.altimeterField = value;
            }
        }
        
        public string METAR_Wind {
            get {
                return this.mETAR_WindField;
            }
            set {
                this.mETAR_WindField = value;
            }
        }
        
        public double Headwind {
            get {
                return this.headwindField;
            }
            set {
                this.headwindField = value;
            }
        }
        
        public double Crosswind {
            get {
                return this.crosswindField;
            }
            set {
                this.crosswindField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class AnalysisResult
    {
        
        private Analysis analysisField;
        
        private VSpeeds1 vSpeedsField;
        
        private LDDistance lDDistanceField;
        
        public Analysis Analysis {
            get {
                return this.analysisField;
            }
            set {
                this.analysisField = value;
            }
        }
        
        public VSpeeds1 VSpeeds {
            get {
                return this.vSpeedsField;
            }
            set {
                this.vSpeedsField = value;
            }
        }
        
        public LDDistance LDDistance {
            get {
                return this.lDDistanceField;
            }
            set {
                this.lDDistanceField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class Analysis
    {
        
        private PerfTail tailField;
        
        private Conditions conditionsField;
        
        private Flap flapField;
        
        private Runway runwayField;
        
        private long weightLimitField;
        
        private long adjTOWLimitField;
        
        private long actualWeightField;
        
        private string weightLimitCodeField;
        
        private string weightLimitReasonField;
        
        private string adjTOWLimitCodeField;
        
        private string adjTOWLimitReasonField;
        
        private long levelOffAltField;
        
        private long maxV1Field;
        
        private long maxVRField;
        
        private long maxV2Field;
        
        private double maxPwrField;
        
        private double maxPwrCTRField;
        
        private double vRATField;
        
        private double sPDimpField;
        
        private long fieldLimitField;
        
        private long climbLimitField;
        
        private string typeRunField;
        
        private int limitingObstacleIndexField;
        
        public PerfTail Tail {
            get {
                return this.tailField;
            }
            set {
                this.tailField = value;
            }
        }
        
        public Conditions Conditions {
            get {
                return this.conditionsField;
            }
            set {
                this.conditionsField = value;
            }
        }
        
        public Flap Flap {
            get {
                return this.flapField;
            }
            set {
                this.flapField = value;
            }
        }
        
        public Runway Runway {
            get {
                return this.runwayField;
            }
            set {
                this.runwayField = value;
            }
        }
        
        public long WeightLimit {
            get {
                return this.weightLimitField;
            }
            set {
                this.weightLimitField = value;
            }
        }
        
        public long AdjTOWLimit {
            get {
                return this.adjTOWLimitField;
            }
            set {
                this.adjTOWLimitField = value;
            }
        }
        
        public long ActualWeight {
            get {
                return this.actualWeightField;
            }
            set {
                this.actualWeightField = value;
            }
        }
        
        public string WeightLimitCode {
            get {
                return this.weightLimitCodeField;
            }
            set {
                this.weightLimitCodeField = value;
            }
        }
        
        public string WeightLimitReason {
            get {
                return this.weightLimitReasonField;
            }
            set {
                this.weightLimitReasonField = value;
            }
        }
        
        public string AdjTOWLimitCode {
            get {
                return this.adjTOWLimitCodeField;
            }
            set {
                this.adjTOWLimitCodeField = value;
            }
        }
        
        public string AdjTOWLimitReason {
            get {
                return this.adjTOWLimitReasonField;
            }
            set {
                this.adjTOWLimitReasonField = value;
            }
        }
        
        public long LevelOffAlt {
            get {
                return this.levelOffAltField;
            }
            set {
                this.levelOffAltField = value;
            }
        }
        
        public long MaxV1 {
            get {
                return this.maxV1Field;
            }
            set {
                this.maxV1Field = value;
            }
        }
        
        public long MaxVR {
            get {
                return this.maxVRField;
            }
            set {
                this.maxVRField = value;
            }
        }
        
        public long MaxV2 {
            get {
                return this.maxV2Field;
            }
            set {
                this.maxV2Field = value;
            }
        }
        
        public double MaxPwr {
            get {
                return this.maxPwrField;
            }
            set {
                this.maxPwrField = value;
            }
        }
        
        public double MaxPwrCTR {
            get {
                return this.maxPwrCTRField;
            }
            set {
                this.maxPwrCTRField = value;
            }
        }
        
        public double VRAT {
            get {
                return this.vRATField;
            }
            set {
                this.vRATField = value;
            }
        }
        
        public double SPDimp {
            get {
                return this.sPDimpField;
            }
            set {
                this.sPDimpField = value;
            }
        }
        
        public long FieldLimit {
            get {
                return this.fieldLimitField;
            }
            set {
                this.fieldLimitField = value;
            }
        }
        
        public long ClimbLimit {
            get {
                return this.climbLimitField;
            }
            set {
                this.climbLimitField = value;
            }
        }
        
        public string TypeRun {
            get {
                return this.typeRunField;
            }
            set {
                this.typeRunField = value;
            }
        }
        
        public int LimitingObstacleIndex {
            get {
                return this.limitingObstacleIndexField;
            }
            set {
                this.limitingObstacleIndexField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class PerfTail
    {
        
        private int[] mELSField;
        
        private int[] cNTMSField;
        
        private int[] bLEDSField;
        
        private int[] mISCField;
        
        private int[] defaultMELSField;
        
        private int[] defaultCNTMSField;
        
        private int[] defaultBLEDSField;
        
        private int[] defaultMISCField;
        
        private ACOption[] aCOptionsField;
        
        private ACOption[] defaultACOptionsField;
        
        private string configDocumentField;
        
        private string orderIDField;
        
        private double binVersionField;
        
        private long levelOffHeightField;
        
        private bool hasVFSField;
        
        private string vFSLabelField;
        
        private bool m_bTOLocalField;
        
        private bool m_bLDLocalField;
        
        private string m_sLocalBinNameField;
        
        private string m_sLocalBinURLField;
        
        private bool lDCalcOverLimitField;
        
        private string scapVersionInfoTOField;
        
        private string scapVersionInfoLDField;
        
        private string runtimeVersionField;
        
        private bool hasRDTField;
        
        private bool tOAreOptionsChangedField;
        
        private bool lDAreOptionsChangedField;
        
        private int max_HdwCompField;
        
        private int min_HdwCompField;
        
        private string tailNumberField;
        
        private string user_NameField;
        
        private string aircraftField;
        
        private string engineField;
        
        private string obs_RuleSetField;
        
        private tKiloPounds kiloPoundsField;
        
        private long sTPLINField;
        
        private long gOLINField;
        
        private long mTOWField;
        
        private long mLDWField;
        
        private long minTOWField;
        
        private long minLDWField;
        
        private bool tOLocalField;
        
        private bool lDLocalField;
        
        private string localBinNameField;
        
        private string localBinURLField;
        
        private System.DateTime lastUpdateField;
        
        private Flap[] flapsField;
        
        private int perfTemperatureIncrementField;
        
        private bool noObsField;
        
        public int[] MELS {
            get {
                return this.mELSField;
            }
            set {
                this.mELSField = value;
            }
        }
        
        public int[] CNTMS {
            get {
                return this.cNTMSField;
            }
            set {
                this.cNTMSField = value;
            }
        }
        
        public int[] BLEDS {
            get {
                return this.bLEDSField;
            }
            set {
                this.bLEDSField = value;
            }
        }
        
        public int[] MISC {
            get {
                return this.mISCField;
            }
            set {
                this.mISCField = value;
            }
        }
        
        public int[] DefaultMELS {
            get {
                return this.defaultMELSField;
            }
            set {
                this.defaultMELSField = value;
            }
        }
        
        public int[] DefaultCNTMS {
            get {
                return this.defaultCNTMSField;
            }
            set {
                this.defaultCNTMSField = value;
            }
        }
        
        public int[] DefaultBLEDS {
            get {
                return this.defaultBLEDSField;
            }
            set {
                this.defaultBLEDSField = value;
            }
        }
        
        public int[] DefaultMISC {
            get {
                return this.defaultMISCField;
            }
            set {
                this.defaultMISCField = value;
            }
        }
        
        public ACOption[] ACOptions {
            get {
                return this.aCOptionsField;
            }
            set {
                this.aCOptionsField = value;
            }
        }
        
        public ACOption[] DefaultACOptions {
            get {
                return this.defaultACOptionsField;
            }
            set {
                this.defaultACOptionsField = value;
            }
        }
        
        public string ConfigDocument {
            get {
                return this.configDocumentField;
            }
            set {
                this.configDocumentField = value;
            }
        }
        
        public string OrderID {
            get {
                return this.orderIDField;
            }
            set {
                this.orderIDField = value;
            }
        }
        
        public double BinVersion {
            get {
                return this.binVersionField;
            }
            set {
                this.binVersionField = value;
            }
        }
        
        public long LevelOffHeight {
            get {
                return this.levelOffHeightField;
            }
            set {
                this.levelOffHeightField = value;
            }
        }
        
        public bool HasVFS {
            get {
                return this.hasVFSField;
            }
            set {
                this.hasVFSField = value;
            }
        }
        
        public string VFSLabel {
            get {
                return this.vFSLabelField;
            }
            set {
                this.vFSLabelField = value;
            }
        }
        
        public bool m_bTOLocal {
            get {
                return this.m_bTOLocalField;
            }
            set {
                this.m_bTOLocalField = value;
            }
        }
        
        public bool m_bLDLocal {
            get {
                return this.m_bLDLocalField;
            }
            set {
                this.m_bLDLocalField = value;
            }
        }
        
        public string m_sLocalBinName {
            get {
                return this.m_sLocalBinNameField;
            }
            set {
                this.m_sLocalBinNameField = value;
            }
        }
        
        public string m_sLocalBinURL {
            get {
                return this.m_sLocalBinURLField;
            }
            set {
                this.m_sLocalBinURLField = value;
            }
        }
        
        public bool LDCalcOverLimit {
            get {
                return this.lDCalcOverLimitField;
            }
            set {
                this.lDCalcOverLimitField = value;
            }
        }
        
        public string ScapVersionInfoTO {
            get {
                return this.scapVersionInfoTOField;
            }
            set {
                this.scapVersionInfoTOField = value;
            }
        }
        
        public string ScapVersionInfoLD {
            get {
                return this.scapVersionInfoLDField;
            }
            set {
                this.scapVersionInfoLDField = value;
            }
        }
        
        public string RuntimeVersion {
            get {
                return this.runtimeVersionField;
            }
            set {
                this.runtimeVersionField = value;
            }
        }
        
        public bool HasRDT {
            get {
                return this.hasRDTField;
            }
            set {
                this.hasRDTField = value;
            }
        }
        
        public bool TOAreOptionsChanged {
            get {
                return this.tOAreOptionsChangedField;
            }
            set {
                this.tOAreOptionsChangedField = value;
            }
        }
        
        public bool LDAreOptionsChanged {
            get {
                return this.lDAreOptionsChangedField;
            }
            set {
                this.lDAreOptionsChangedField = value;
            }
        }
        
        public int Max_HdwComp {
            get {
                return this.max_HdwCompField;
            }
            set {
                this.max_HdwCompField = value;
            }
        }
        
        public int Min_HdwComp {
            get {
                return this.min_HdwCompField;
            }
            set {
                this.min_HdwCompField = value;
            }
        }
        
        public string TailNumber {
            get {
                return this.tailNumberField;
            }
            set {
                this.tailNumberField = value;
            }
        }
        
        public string User_Name {
            get {
                return this.user_NameField;
            }
            set {
                this.user_NameField = value;
            }
        }
        
        public string Aircraft {
            get {
                return this.aircraftField;
            }
            set {
                this.aircraftField = value;
            }
        }
        
        public string Engine {
            get {
                return this.engineField;
            }
            set {
                this.engineField = value;
            }
        }
        
        public string Obs_RuleSet {
            get {
                return this.obs_RuleSetField;
            }
            set {
                this.obs_RuleSetField = value;
            }
        }
        
        public tKiloPounds KiloPounds {
            get {
                return this.kiloPoundsField;
            }
            set {
                this.kiloPoundsField = value;
            }
        }
        
        public long STPLIN {
            get {
                return this.sTPLINField;
            }
            set {
                this.sTPLINField = value;
            }
        }
        
        public long GOLIN {
            get {
                return this.gOLINField;
            }
            set {
                this.gOLINField = value;
            }
        }
        
        public long MTOW {
            get {
                return this.mTOWField;
            }
            set {
                this.mTOWField = value;
            }
        }
        
        public long MLDW {
            get {
                return this.mLDWField;
            }
            set {
                this.mLDWField = value;
            }
        }
        
        public long MinTOW {
            get {
                return this.minTOWField;
            }
            set {
                this.minTOWField = value;
            }
        }
        
        public long MinLDW {
            get {
                return this.minLDWField;
            }
            set {
                this.minLDWField = value;
            }
        }
        
        public bool TOLocal {
            get {
                return this.tOLocalField;
            }
            set {
                this.tOLocalField = value;
            }
        }
        
        public bool LDLocal {
            get {
                return this.lDLocalField;
            }
            set {
                this.lDLocalField = value;
            }
        }
        
        public string LocalBinName {
            get {
                return this.localBinNameField;
            }
            set {
                this.localBinNameField = value;
            }
        }
        
        public string LocalBinURL {
            get {
                return this.localBinURLField;
            }
            set {
                this.localBinURLField = value;
            }
        }
        
        public System.DateTime LastUpdate {
            get {
                return this.lastUpdateField;
            }
            set {
                this.lastUpdateField = value;
            }
        }
        
        public Flap[] Flaps {
            get {
                return this.flapsField;
            }
            set {
                this.flapsField = value;
            }
        }
        
        public int PerfTemperatureIncrement {
            get {
                return this.perfTemperatureIncrementField;
            }
            set {
                this.perfTemperatureIncrementField = value;
            }
        }
        
        public bool NoObs {
            get {
                return this.noObsField;
            }
            set {
                this.noObsField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class ACOption
    {
        
        private string nameField;
        
        private string phaseField;
        
        private string typeField;
        
        private bool selectedField;
        
        private int idField;
        
        private string groupField;
        
        private int[] conflictsField;
        
        private string keywordField;
        
        private string valueField;
        
        private bool allowRDTField;
        
        public string Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        public string Phase {
            get {
                return this.phaseField;
            }
            set {
                this.phaseField = value;
            }
        }
        
        public string Type {
            get {
                return this.typeField;
            }
            set {
                this.typeField = value;
            }
        }
        
        public bool Selected {
            get {
                return this.selectedField;
            }
            set {
                this.selectedField = value;
            }
        }
        
        public int ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public string Group {
            get {
                return this.groupField;
            }
            set {
                this.groupField = value;
            }
        }
        
        public int[] Conflicts {
            get {
                return this.conflictsField;
            }
            set {
                this.conflictsField = value;
            }
        }
        
        public string Keyword {
            get {
                return this.keywordField;
            }
            set {
                this.keywordField = value;
            }
        }
        
        public string Value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
            }
        }
        
        public bool AllowRDT {
            get {
                return this.allowRDTField;
            }
            set {
                this.allowRDTField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class Flap
    {
        
        private string flapSettingField;
        
        private int flapSequenceField;
        
        private string phaseFlightField;
        
        private string obs_CategoryField;
        
        private bool selectedField;
        
        private string flapKeyField;
        
        public string FlapSetting {
            get {
                return this.flapSettingField;
            }
            set {
                this.flapSettingField = value;
            }
        }
        
        public int FlapSequence {
            get {
                return this.flapSequenceField;
            }
            set {
                this.flapSequenceField = value;
            }
        }
        
        public string PhaseFlight {
            get {
                return this.phaseFlightField;
            }
            set {
                this.phaseFlightField = value;
            }
        }
        
        public string Obs_Category {
            get {
                return this.obs_CategoryField;
            }
            set {
                this.obs_CategoryField = value;
            }
        }
        
        public bool Selected {
            get {
                return this.selectedField;
            }
            set {
                this.selectedField = value;
            }
        }
        
        public string FlapKey {
            get {
                return this.flapKeyField;
            }
            set {
                this.flapKeyField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class Runway
    {
        
        private int tORAField;
        
        private int tODAField;
        
        private int aSDAField;
        
        private int lDAField;
        
        private string baseRunwayField;
        
        private string dPTextField;
        
        private string shortenRunwayInfoField;
        
        private float endElevationField;
        
        private float elevationField;
        
        private float trueHeadingField;
        
        private float magHeadingField;
        
        private string runwayNoteField;
        
        private string iCAOField;
        
        private string runway1Field;
        
        private string runwayTypeField;
        
        private int lengthField;
        
        private int clearwayField;
        
        private int stopwayField;
        
        private int landing_LengthField;
        
        private double slopeField;
        
        private bool selectedField;
        
        public int TORA {
            get {
                return this.tORAField;
            }
            set {
                this.tORAField = value;
            }
        }
        
        public int TODA {
            get {
                return this.tODAField;
            }
            set {
                this.tODAField = value;
            }
        }
        
        public int ASDA {
            get {
                return this.aSDAField;
            }
            set {
                this.aSDAField = value;
            }
        }
        
        public int LDA {
            get {
                return this.lDAField;
            }
            set {
                this.lDAField = value;
            }
        }
        
        public string BaseRunway {
            get {
                return this.baseRunwayField;
            }
            set {
                this.baseRunwayField = value;
            }
        }
        
        public string DPText {
            get {
                return this.dPTextField;
            }
            set {
                this.dPTextField = value;
            }
        }
        
        public string ShortenRunwayInfo {
            get {
                return this.shortenRunwayInfoField;
            }
            set {
                this.shortenRunwayInfoField = value;
            }
        }
        
        public float EndElevation {
            get {
                return this.endElevationField;
            }
            set {
                this.endElevationField = value;
            }
        }
        
        public float Elevation {
            get {
                return this.elevationField;
            }
            set {
                this.elevationField = value;
            }
        }
        
        public float TrueHeading {
            get {
                return this.trueHeadingField;
            }
            set {
                this.trueHeadingField = value;
            }
        }
        
        public float MagHeading {
            get {
                return this.magHeadingField;
            }
            set {
                this.magHeadingField = value;
            }
        }
        
        public string RunwayNote {
            get {
                return this.runwayNoteField;
            }
            set {
                this.runwayNoteField = value;
            }
        }
        
        public string ICAO {
            get {
                return this.iCAOField;
            }
            set {
                this.iCAOField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("Runway")]
        public string Runway1 {
            get {
                return this.runway1Field;
            }
            set {
                this.runway1Field = value;
            }
        }
        
        public string RunwayType {
            get {
                return this.runwayTypeField;
            }
            set {
                this.runwayTypeField = value;
            }
        }
        
        public int Length {
            get {
                return this.lengthField;
            }
            set {
                this.lengthField = value;
            }
        }
        
        public int Clearway {
            get {
                return this.clearwayField;
            }
            set {
                this.clearwayField = value;
            }
        }
        
        public int Stopway {
            get {
                return this.stopwayField;
            }
            set {
                this.stopwayField = value;
            }
        }
        
        public int Landing_Length {
            get {
                return this.landing_LengthField;
            }
            set {
                this.landing_LengthField = value;
            }
        }
        
        public double Slope {
            get {
                return this.slopeField;
            }
            set {
                this.slopeField = value;
            }
        }
        
        public bool Selected {
            get {
                return this.selectedField;
            }
            set {
                this.selectedField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class VSpeeds1
    {
        
        private long aCTFLField;
        
        private EmergencyReturnResult emergencyReturnResultField;
        
        private long weightUsedField;
        
        private long v1Field;
        
        private long vrField;
        
        private long vFSField;
        
        private long v2Field;
        
        private long asTempField;
        
        private double pwrField;
        
        public long ACTFL {
            get {
                return this.aCTFLField;
            }
            set {
                this.aCTFLField = value;
            }
        }
        
        public EmergencyReturnResult EmergencyReturnResult {
            get {
                return this.emergencyReturnResultField;
            }
            set {
                this.emergencyReturnResultField = value;
            }
        }
        
        public long WeightUsed {
            get {
                return this.weightUsedField;
            }
            set {
                this.weightUsedField = value;
            }
        }
        
        public long V1 {
            get {
                return this.v1Field;
            }
            set {
                this.v1Field = value;
            }
        }
        
        public long VR {
            get {
                return this.vrField;
            }
            set {
                this.vrField = value;
            }
        }
        
        public long VFS {
            get {
                return this.vFSField;
            }
            set {
                this.vFSField = value;
            }
        }
        
        public long V2 {
            get {
                return this.v2Field;
            }
            set {
                this.v2Field = value;
            }
        }
        
        public long AsTemp {
            get {
                return this.asTempField;
            }
            set {
                this.asTempField = value;
            }
        }
        
        public double Pwr {
            get {
                return this.pwrField;
            }
            set {
                this.pwrField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class EmergencyReturnResult
    {
        
        private bool hasCriticalErrorField;
        
        private string critalErrorTextField;
        
        private bool perfHasWarningField;
        
        private string perfWarningMessageField;
        
        private string perfLimitDescriptionField;
        
        private string perfLimitCodeField;
        
        private bool maxWeightHasWarningField;
        
        private string maxWeightErrorMessageField;
        
        private string maxWeightErrorCodeField;
        
        private float maxWeightField;
        
        private float approachClimbGradientField;
        
        private float distanceField;
        
        private float safeDistanceField;
        
        private int vREFField;
        
        private int vAPPField;
        
        private int vFSField;
        
        private float requiredFieldLengthField;
        
        private string requiredFieldLengthLabelField;
        
        public bool HasCriticalError {
            get {
                return this.hasCriticalErrorField;
            }
            set {
                this.hasCriticalErrorField = value;
            }
        }
        
        public string CritalErrorText {
            get {
                return this.critalErrorTextField;
            }
            set {
                this.critalErrorTextField = value;
            }
        }
        
        public bool PerfHasWarning {
            get {
                return this.perfHasWarningField;
            }
            set {
                this.perfHasWarningField = value;
            }
        }
        
        public string PerfWarningMessage {
            get {
                return this.perfWarningMessageField;
            }
            set {
                this.perfWarningMessageField = value;
            }
        }
        
        public string PerfLimitDescription {
            get {
                return this.perfLimitDescriptionField;
            }
            set {
                this.perfLimitDescriptionField = value;
            }
        }
        
        public string PerfLimitCode {
            get {
                return this.perfLimitCodeField;
            }
            set {
                this.perfLimitCodeField = value;
            }
        }
        
        public bool MaxWeightHasWarning {
            get {
                return this.maxWeightHasWarningField;
            }
            set {
                this.maxWeightHasWarningField = value;
            }
        }
        
        public string MaxWeightErrorMessage {
            get {
                return this.maxWeightErrorMessageField;
            }
            set {
                this.maxWeightErrorMessageField = value;
            }
        }
        
        public string MaxWeightErrorCode {
            get {
                return this.maxWeightErrorCodeField;
            }
            set {
                this.maxWeightErrorCodeField = value;
            }
        }
        
        public float MaxWeight {
            get {
                return this.maxWeightField;
            }
            set {
                this.maxWeightField = value;
            }
        }
        
        public float ApproachClimbGradient {
            get {
                return this.approachClimbGradientField;
            }
            set {
                this.approachClimbGradientField = value;
            }
        }
        
        public float Distance {
            get {
                return this.distanceField;
            }
            set {
                this.distanceField = value;
            }
        }
        
        public float SafeDistance {
            get {
                return this.safeDistanceField;
            }
            set {
                this.safeDistanceField = value;
            }
        }
        
        public int VREF {
            get {
                return this.vREFField;
            }
            set {
                this.vREFField = value;
            }
        }
        
        public int VAPP {
            get {
                return this.vAPPField;
            }
            set {
                this.vAPPField = value;
            }
        }
        
        public int VFS {
            get {
                return this.vFSField;
            }
            set {
                this.vFSField = value;
            }
        }
        
        public float RequiredFieldLength {
            get {
                return this.requiredFieldLengthField;
            }
            set {
                this.requiredFieldLengthField = value;
            }
        }
        
        public string RequiredFieldLengthLabel {
            get {
                return this.requiredFieldLengthLabelField;
            }
            set {
                this.requiredFieldLengthLabelField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://atlas.apg.aero/MobilePerform/")]
    public partial class LDDistance
    {
        
        private double vRefField;
        
        private double vAppField;
        
        private float approachClimbGradientField;
        
        private long landingDistanceField;
        
        private long vFSField;
        
        private long safetyDistanceField;
        
        private long weightUsedField;
        
        private float requiredFieldLengthField;
        
        private string requiredFieldLengthLabelField;
        
        public double VRef {
            get {
                return this.vRefField;
            }
            set {
                this.vRefField = value;
            }
        }
        
        public double VApp {
            get {
                return this.vAppField;
            }
            set {
                this.vAppField = value;
            }
        }
        
        public float ApproachClimbGradient {
            get {
                return this.approachClimbGradientField;
            }
            set {
                this.approachClimbGradientField = value;
            }
        }
        
        public long LandingDistance {
            get {
                return this.landingDistanceField;
            }
            set {
                this.landingDistanceField = value;
            }
        }
        
        public long VFS {
            get {
                return this.vFSField;
            }
            set {
                this.vFSField = value;
            }
        }
        
        public long SafetyDistance {
            get {
                return this.safetyDistanceField;
            }
            set {
                this.safetyDistanceField = value;
            }
        }
        
        public long WeightUsed {
            get {
                return this.weightUsedField;
            }
            set {
                this.weightUsedField = value;
            }
        }
        
        public float RequiredFieldLength {
            get {
                return this.requiredFieldLengthField;
            }
            set {
                this.requiredFieldLengthField = value;
            }
        }
        
        public string RequiredFieldLengthLabel {
            get {
                return this.requiredFieldLengthLabelField;
            }
            set {
                this.requiredFieldLengthLabelField = value;
            }
        }
    }
}
