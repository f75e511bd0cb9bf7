namespace SelnoTix.FlightPlanning {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SelnoTix.FlightPlanning.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string BorderIntersection_PerformingBorderIntersectionCalculation {
            get {
                return ResourceManager.GetString("BorderIntersection_PerformingBorderIntersectionCalculation", resourceCulture);
            }
        }
        
        public static string BorderIntersection_PleaseSelectRoute {
            get {
                return ResourceManager.GetString("BorderIntersection_PleaseSelectRoute", resourceCulture);
            }
        }
        
        public static string BorderIntersection_WaitingForFlightCalculationToFinish {
            get {
                return ResourceManager.GetString("BorderIntersection_WaitingForFlightCalculationToFinish", resourceCulture);
            }
        }
        
        public static string DataNotAvailable_Abbreviated {
            get {
                return ResourceManager.GetString("DataNotAvailable_Abbreviated", resourceCulture);
            }
        }
        
        public static string DispatchView_EnrouteTerrainAnalysisReportDetected_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_EnrouteTerrainAnalysisReportDetected_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_EnrouteTerrainAnalysisReportDetected_WarningBox_Acknowledged {
            get {
                return ResourceManager.GetString("DispatchView_EnrouteTerrainAnalysisReportDetected_WarningBox_Acknowledged", resourceCulture);
            }
        }
        
        public static string DispatchView_EnrouteTerrainAnalysisReportDetected_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("DispatchView_EnrouteTerrainAnalysisReportDetected_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string DispatchView_ETPAdditionalFuelRequire_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_ETPAdditionalFuelRequire_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_ETPAdditionalFuelRequire_WarningBox_2 {
            get {
                return ResourceManager.GetString("DispatchView_ETPAdditionalFuelRequire_WarningBox_2", resourceCulture);
            }
        }
        
        public static string DispatchView_ETPAdditionalFuelRequire_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("DispatchView_ETPAdditionalFuelRequire_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string DispatchView_GridMoraValidation_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_GridMoraValidation_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_GridMoraValidation_WarningBox_Acknowledged {
            get {
                return ResourceManager.GetString("DispatchView_GridMoraValidation_WarningBox_Acknowledged", resourceCulture);
            }
        }
        
        public static string DispatchView_GridMoraValidation_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("DispatchView_GridMoraValidation_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string DispatchView_MelDetected_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_MelDetected_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_MelDetected_WarningBox_Acknowledged {
            get {
                return ResourceManager.GetString("DispatchView_MelDetected_WarningBox_Acknowledged", resourceCulture);
            }
        }
        
        public static string DispatchView_MelDetected_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("DispatchView_MelDetected_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string DispatchView_OATDetected_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_OATDetected_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_OATDetected_WarningBox_Acknowledged {
            get {
                return ResourceManager.GetString("DispatchView_OATDetected_WarningBox_Acknowledged", resourceCulture);
            }
        }
        
        public static string DispatchView_OATDetected_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("DispatchView_OATDetected_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string DispatchView_Signature_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_Signature_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_Signature_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("DispatchView_Signature_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string DispatchView_Signature_WarningBox_AcknowledgeText1 {
            get {
                return ResourceManager.GetString("DispatchView_Signature_WarningBox_AcknowledgeText1", resourceCulture);
            }
        }
        
        public static string DispatchView_Signature_WarningBox1 {
            get {
                return ResourceManager.GetString("DispatchView_Signature_WarningBox1", resourceCulture);
            }
        }
        
        public static string DispatchView_TLReportDetected_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_TLReportDetected_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_TLReportDetected_WarningBox_Acknowledged {
            get {
                return ResourceManager.GetString("DispatchView_TLReportDetected_WarningBox_Acknowledged", resourceCulture);
            }
        }
        
        public static string DispatchView_TLReportDetected_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("DispatchView_TLReportDetected_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string DispatchView_UploadNotPossible_Message1_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_UploadNotPossible_Message1_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_UploadNotPossible_Message2_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_UploadNotPossible_Message2_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchView_UploadNotPossible_Message3_WarningBox {
            get {
                return ResourceManager.GetString("DispatchView_UploadNotPossible_Message3_WarningBox", resourceCulture);
            }
        }
        
        public static string DispatchViewModel_EditATCManually_WarningContent {
            get {
                return ResourceManager.GetString("DispatchViewModel_EditATCManually_WarningContent", resourceCulture);
            }
        }
        
        public static string DispatchViewModel_EditATCManually_WarningHeader {
            get {
                return ResourceManager.GetString("DispatchViewModel_EditATCManually_WarningHeader", resourceCulture);
            }
        }
        
        public static string DraftFlightModule_OpenDialogTitle {
            get {
                return ResourceManager.GetString("DraftFlightModule_OpenDialogTitle", resourceCulture);
            }
        }
        
        public static string EditRouteView_RouteValidation_WarningBox {
            get {
                return ResourceManager.GetString("EditRouteView_RouteValidation_WarningBox", resourceCulture);
            }
        }
        
        public static string EditRouteView_RouteValidation_WarningBox_Acknowledged {
            get {
                return ResourceManager.GetString("EditRouteView_RouteValidation_WarningBox_Acknowledged", resourceCulture);
            }
        }
        
        public static string EditRouteView_RouteValidation_WarningBox_AcknowledgeText {
            get {
                return ResourceManager.GetString("EditRouteView_RouteValidation_WarningBox_AcknowledgeText", resourceCulture);
            }
        }
        
        public static string Error_creating_next_leg_caption {
            get {
                return ResourceManager.GetString("Error_creating_next_leg_caption", resourceCulture);
            }
        }
        
        public static string Error_creating_next_leg_text {
            get {
                return ResourceManager.GetString("Error_creating_next_leg_text", resourceCulture);
            }
        }
        
        public static string ETPETOPSSelector_ChangesNotAppliedMessage {
            get {
                return ResourceManager.GetString("ETPETOPSSelector_ChangesNotAppliedMessage", resourceCulture);
            }
        }
        
        public static string ETPETOPSSelector_MessageBox_Caption {
            get {
                return ResourceManager.GetString("ETPETOPSSelector_MessageBox_Caption", resourceCulture);
            }
        }
        
        public static string ETPETOPSSelector_MessageBox_DisableFlightAsETOPS_Warning {
            get {
                return ResourceManager.GetString("ETPETOPSSelector_MessageBox_DisableFlightAsETOPS_Warning", resourceCulture);
            }
        }
        
        public static string ETPETOPSSelector_MessageBox_Min2Airports_Error {
            get {
                return ResourceManager.GetString("ETPETOPSSelector_MessageBox_Min2Airports_Error", resourceCulture);
            }
        }
        
        public static string FetchRoutesCommand_Shortcut {
            get {
                return ResourceManager.GetString("FetchRoutesCommand_Shortcut", resourceCulture);
            }
        }
        
        public static string FetchRoutesCommand_Title {
            get {
                return ResourceManager.GetString("FetchRoutesCommand_Title", resourceCulture);
            }
        }
        
        public static string FetchRoutesCommand_Tooltip {
            get {
                return ResourceManager.GetString("FetchRoutesCommand_Tooltip", resourceCulture);
            }
        }
        
        public static string FlightATCInfoView_DispatcherOtherInfo {
            get {
                return ResourceManager.GetString("FlightATCInfoView_DispatcherOtherInfo", resourceCulture);
            }
        }
        
        public static string FlightATCInfoView_Item18Label {
            get {
                return ResourceManager.GetString("FlightATCInfoView_Item18Label", resourceCulture);
            }
        }
        
        public static string FlightATCInfoView_Item18Label_ST {
            get {
                return ResourceManager.GetString("FlightATCInfoView_Item18Label_ST", resourceCulture);
            }
        }
        
        public static string FlightATCInfoView_TypeOfFlightLabel {
            get {
                return ResourceManager.GetString("FlightATCInfoView_TypeOfFlightLabel", resourceCulture);
            }
        }
        
        public static string FlightATCInfoView_TypeOfFlightLabel_ST {
            get {
                return ResourceManager.GetString("FlightATCInfoView_TypeOfFlightLabel_ST", resourceCulture);
            }
        }
        
        public static string FlightCalculation_RouteDistanceNotValid {
            get {
                return ResourceManager.GetString("FlightCalculation_RouteDistanceNotValid", resourceCulture);
            }
        }
        
        public static string FlightCalculation_WaypointDistanceNotValid {
            get {
                return ResourceManager.GetString("FlightCalculation_WaypointDistanceNotValid", resourceCulture);
            }
        }
        
        public static string FlightCrewView_CrewDataColumnHeader {
            get {
                return ResourceManager.GetString("FlightCrewView_CrewDataColumnHeader", resourceCulture);
            }
        }
        
        public static string FlightCrewView_CrewIDColumnHeader {
            get {
                return ResourceManager.GetString("FlightCrewView_CrewIDColumnHeader", resourceCulture);
            }
        }
        
        public static string FlightCrewView_CrewRoleColumnHeader {
            get {
                return ResourceManager.GetString("FlightCrewView_CrewRoleColumnHeader", resourceCulture);
            }
        }
        
        public static string FlightDispatchView_DesignatorForDep {
            get {
                return ResourceManager.GetString("FlightDispatchView_DesignatorForDep", resourceCulture);
            }
        }
        
        public static string FlightDispatchView_DispatcherNameLabel {
            get {
                return ResourceManager.GetString("FlightDispatchView_DispatcherNameLabel", resourceCulture);
            }
        }
        
        public static string FlightDispatchView_DispatcherNameLabel_ST {
            get {
                return ResourceManager.GetString("FlightDispatchView_DispatcherNameLabel_ST", resourceCulture);
            }
        }
        
        public static string FlightDispatchView_FlightRules {
            get {
                return ResourceManager.GetString("FlightDispatchView_FlightRules", resourceCulture);
            }
        }
        
        public static string FlightDispatchView_FlightRules_ST {
            get {
                return ResourceManager.GetString("FlightDispatchView_FlightRules_ST", resourceCulture);
            }
        }
        
        public static string FlightDispatchView_NumberOfAircraftsLabel {
            get {
                return ResourceManager.GetString("FlightDispatchView_NumberOfAircraftsLabel", resourceCulture);
            }
        }
        
        public static string FlightDispatchView_NumberOfAircraftsLabel_ST {
            get {
                return ResourceManager.GetString("FlightDispatchView_NumberOfAircraftsLabel_ST", resourceCulture);
            }
        }
        
        public static string FlightEnvelopeView_EnvelopeLabel {
            get {
                return ResourceManager.GetString("FlightEnvelopeView_EnvelopeLabel", resourceCulture);
            }
        }
        
        public static string FlightEnvelopeView_FuelChangeChartPointLabel {
            get {
                return ResourceManager.GetString("FlightEnvelopeView_FuelChangeChartPointLabel", resourceCulture);
            }
        }
        
        public static string FlightEnvelopeView_LandingChartPointLabel {
            get {
                return ResourceManager.GetString("FlightEnvelopeView_LandingChartPointLabel", resourceCulture);
            }
        }
        
        public static string FlightEnvelopeView_PreviewItem_Header {
            get {
                return ResourceManager.GetString("FlightEnvelopeView_PreviewItem_Header", resourceCulture);
            }
        }
        
        public static string FlightEnvelopeView_TakeOffChartPointLabel {
            get {
                return ResourceManager.GetString("FlightEnvelopeView_TakeOffChartPointLabel", resourceCulture);
            }
        }
        
        public static string FlightEnvelopeView_ZeroFuelChartPointLabel {
            get {
                return ResourceManager.GetString("FlightEnvelopeView_ZeroFuelChartPointLabel", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_ManuallySetFlightLevelNotPossible {
            get {
                return ResourceManager.GetString("FlightgViewModel_ManuallySetFlightLevelNotPossible", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_NoOptimalFlightLevelCouldBeFoundWithinCompanyRouteRestrictions {
            get {
                return ResourceManager.GetString("FlightgViewModel_NoOptimalFlightLevelCouldBeFoundWithinCompanyRouteRestrictions", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_RouteSetFlightLevelNotPossible {
            get {
                return ResourceManager.GetString("FlightgViewModel_RouteSetFlightLevelNotPossible", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByAlreadyFiledData {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByAlreadyFiledData", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByAlreadyFiledDataWasInvalid {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByAlreadyFiledDataWasInvalid", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByDefaulting {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByDefaulting", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByOptimal {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByOptimal", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByOptimalWithinCompanyRouteRestrictions {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByOptimalWithinCompanyRouteRestrictions", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByRouteCorrected {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByRouteCorrected", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByRouteSelection {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByRouteSelection", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByUser {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByUser", resourceCulture);
            }
        }
        
        public static string FlightgViewModel_SelectedOptFLSetByUserCorrected {
            get {
                return ResourceManager.GetString("FlightgViewModel_SelectedOptFLSetByUserCorrected", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_ATC {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_ATC", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_BorderIntersection {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_BorderIntersection", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Crew {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Crew", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_DefaultRsCharts {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_DefaultRsCharts", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Dispatch {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Dispatch", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Envelope {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Envelope", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Flight {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Flight", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_FlightLog {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_FlightLog", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Fuel {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Fuel", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Guide {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Guide", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Input {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Input", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Map {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Map", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_MassAndBalance {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_MassAndBalance", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_MEL {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_MEL", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Notams {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Notams", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_RiskAssessment {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_RiskAssessment", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Route {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Route", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_RunwayAnalysis {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_RunwayAnalysis", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_Summary {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_Summary", resourceCulture);
            }
        }
        
        public static string FlightView_ItemHeader_WX {
            get {
                return ResourceManager.GetString("FlightView_ItemHeader_WX", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ACConfig {
            get {
                return ResourceManager.GetString("FlightViewModel_ACConfig", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AccountNameAndICAOLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AccountNameAndICAOLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AccountNameAndICAOLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AccountNameAndICAOLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ACMLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_ACMLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ACMLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_ACMLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ADEPLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_ADEPLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ADEPLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_ADEPLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftActualFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftActualFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftActualFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftActualFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftAdditionalFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftAdditionalFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftAdditionalFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftAdditionalFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftBallastFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftBallastFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftBallastFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftBallastFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftBallastFuelMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftBallastFuelMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftBallastMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftBallastMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftBasicOperatingMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftBasicOperatingMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftBasicOperatingMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftBasicOperatingMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftClimbProfileLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftClimbProfileLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftClimbProfileLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftClimbProfileLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftCOMPFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftCOMPFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftConfigurationLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftConfigurationLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftConfigurationLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftConfigurationLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftContingencyFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftContingencyFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftContingencyFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftContingencyFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftCruiseProfileLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftCruiseProfileLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftCruiseProfileLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftCruiseProfileLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftDataInputViewHeader {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftDataInputViewHeader", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftDescendProfileLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftDescendProfileLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftDescendProfileLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftDescendProfileLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftEXTRFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftEXTRFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftEXTRFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftEXTRFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftFRSVFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftFRSVFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftFRSVFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftFRSVFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftFuelPolicyLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftFuelPolicyLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftHoldingProfileLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftHoldingProfileLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftHoldingProfileLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftHoldingProfileLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftLandingMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftLandingMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftLandingMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftLandingMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMaxLandingMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMaxLandingMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMaxRampMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMaxRampMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMaxTakeOffMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMaxTakeOffMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMaxZeroFuelMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMaxZeroFuelMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMinimumRequiredFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMinimumRequiredFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMinimumRequiredFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMinimumRequiredFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMinRwyLengthLabel {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMinRwyLengthLabel", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftMinRwyLengthLabel_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftMinRwyLengthLabel_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftRampMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftRampMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftRampMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftRampMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftTakeOffMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftTakeOffMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftTakeOffMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftTakeOffMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftTaxiFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftTaxiFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftTaxiFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftTaxiFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftTripFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftTripFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftTripFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftTripFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftZeroFuelMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftZeroFuelMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_AircraftZeroFuelMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_AircraftZeroFuelMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ALT1LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_ALT1LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ALT1LabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_ALT1LabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ALT2LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_ALT2LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ALT2LabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_ALT2LabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_BasicData_ALT1LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_BasicData_ALT1LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_BasicData_ALT1LabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_BasicData_ALT1LabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_BasicData_ALT2LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_BasicData_ALT2LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_BasicData_ALT2LabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_BasicData_ALT2LabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_BasicData_CommercialFlightNumberLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_BasicData_CommercialFlightNumberLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_BasicData_CommercialFlightNumberLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_BasicData_CommercialFlightNumberLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_BasicDataInputViewHeader {
            get {
                return ResourceManager.GetString("FlightViewModel_BasicDataInputViewHeader", resourceCulture);
            }
        }
        
        public static string FlightViewModel_CALabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_CALabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_CALabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_CALabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_CBUploaded {
            get {
                return ResourceManager.GetString("FlightViewModel_CBUploaded", resourceCulture);
            }
        }
        
        public static string FlightViewModel_CompanyFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_CompanyFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_CompanyFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_CompanyFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DALTLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_DALTLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DALTLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_DALTLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DESTLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_DESTLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DESTLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_DESTLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DisplayName {
            get {
                return ResourceManager.GetString("FlightViewModel_DisplayName", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DOFLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_DOFLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DOFLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_DOFLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DOMAircraftLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_DOMAircraftLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DOMAircraftLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_DOMAircraftLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DOMLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_DOMLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_DOMLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_DOMLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ERASelectionLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_ERASelectionLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_ETPSelectionLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_ETPSelectionLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_Exception_CannotSave {
            get {
                return ResourceManager.GetString("FlightViewModel_Exception_CannotSave", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FAASelectionLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FAASelectionLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FLALT1LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FLALT1LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FLALT2LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FLALT2LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FLCBLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FLCBLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FLDALTLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FLDALTLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FlightDataSummaryViewHeader {
            get {
                return ResourceManager.GetString("FlightViewModel_FlightDataSummaryViewHeader", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FlightDataSummaryViewHeader1 {
            get {
                return ResourceManager.GetString("FlightViewModel_FlightDataSummaryViewHeader1", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FlightRules {
            get {
                return ResourceManager.GetString("FlightViewModel_FlightRules", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FlightRules_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_FlightRules_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FLLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FLLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FLLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_FLLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FltNumberLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FltNumberLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FltNumberLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_FltNumberLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FLTypeLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FLTypeLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FOLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FOLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FOLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_FOLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FuelBiosPctLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_FuelBiosPctLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FuelBiosPctLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_FuelBiosPctLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_FuelDataInputViewHeader {
            get {
                return ResourceManager.GetString("FlightViewModel_FuelDataInputViewHeader", resourceCulture);
            }
        }
        
        public static string FlightViewModel_GCDistanceLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_GCDistanceLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_GCDistanceLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_GCDistanceLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_JAASelectionLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_JAASelectionLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_LandingLimitMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_LandingLimitMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_LandingLimitMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_LandingLimitMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_LimitMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_LimitMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_LimitMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_LimitMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_Load_AircraftTaxiFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_Load_AircraftTaxiFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_Load_AircraftTaxiFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_Load_AircraftTaxiFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_Load_AircraftUsableFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_Load_AircraftUsableFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_Load_AircraftUsableFuelLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_Load_AircraftUsableFuelLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_LoadLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_LoadLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_LoadLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_LoadLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_LoadTypeLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_LoadTypeLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_MEL {
            get {
                return ResourceManager.GetString("FlightViewModel_MEL", resourceCulture);
            }
        }
        
        public static string FlightViewModel_OperationSettingsInputViewHeader {
            get {
                return ResourceManager.GetString("FlightViewModel_OperationSettingsInputViewHeader", resourceCulture);
            }
        }
        
        public static string FlightViewModel_PaxLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_PaxLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_PaxLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_PaxLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_PICLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_PICLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_PICLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_PICLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RCFERALabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RCFERALabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RCFSelectionLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RCFSelectionLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RIFDPLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RIFDPLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RIFDPLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RIFDPLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteDistanceLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteDistanceLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteDistanceLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteDistanceLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelector_RouteNotValidated_CannotSave {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelector_RouteNotValidated_CannotSave", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorAutoRouteLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorAutoRouteLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorBestFuelEcononyRouteLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorBestFuelEcononyRouteLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorCFMURoutesLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorCFMURoutesLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorCompanyRoutesLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorCompanyRoutesLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorCompareButtonContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorCompareButtonContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorCustomRoutesLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorCustomRoutesLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorFastRoutingRoutesLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorFastRoutingRoutesLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorGenerateButtonContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorGenerateButtonContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorGraphicalRouteCreationLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorGraphicalRouteCreationLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorLeastTurbulenceRouteLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorLeastTurbulenceRouteLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorLowestCostRouteLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorLowestCostRouteLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorMoreButtonContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorMoreButtonContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorNoRouteFoundText {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorNoRouteFoundText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorNoRouteGeneratedText {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorNoRouteGeneratedText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorRecentlyFiledRoutesLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorRecentlyFiledRoutesLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorRefreshButtonContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorRefreshButtonContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorRouteNotValidatedText {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorRouteNotValidatedText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorRouteRetrievalInProgressText {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorRouteRetrievalInProgressText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorRouteValidatedFailedText {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorRouteValidatedFailedText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorRouteValidatedValidText {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorRouteValidatedValidText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorRouteValidationInProgressText {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorRouteValidationInProgressText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorSaveButtonContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorSaveButtonContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorShortestDistanceRouteLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorShortestDistanceRouteLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorShortestTimeRouteLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorShortestTimeRouteLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorSIDSTARButtonContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorSIDSTARButtonContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorStandardRoutesLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorStandardRoutesLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorUSRoutesLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorUSRoutesLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteSelectorViewHeader {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteSelectorViewHeader", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteTimeLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteTimeLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteTimeLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteTimeLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt1DistLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt1DistLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt1DistLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt1DistLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt1LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt1LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt1LabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt1LabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt2DistLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt2DistLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt2DistLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt2DistLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt2LabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt2LabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToAlt2LabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToAlt2LabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToDAltDistLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToDAltDistLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToDAltDistLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToDAltDistLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToDAltLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToDAltLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToDAltLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToDAltLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToDestLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToDestLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RouteToDestLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RouteToDestLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RunwayAnalysis {
            get {
                return ResourceManager.GetString("FlightViewModel_RunwayAnalysis", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RunwayAnalysisLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RunwayAnalysisLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RunwayAnalysisLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RunwayAnalysisLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RunwayLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_RunwayLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_RunwayLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_RunwayLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SelectedWindOptionLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_SelectedWindOptionLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SelectedWindOptionLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_SelectedWindOptionLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SpecialConditionsLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_SpecialConditionsLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SpecialConditionsLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_SpecialConditionsLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SpeedBiosPctLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_SpeedBiosPctLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SpeedBiosPctLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_SpeedBiosPctLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_STDLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_STDLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_STDLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_STDLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_StructualText {
            get {
                return ResourceManager.GetString("FlightViewModel_StructualText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SummaryHeader_ATC {
            get {
                return ResourceManager.GetString("FlightViewModel_SummaryHeader_ATC", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SummaryHeader_Crew {
            get {
                return ResourceManager.GetString("FlightViewModel_SummaryHeader_Crew", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SummaryHeader_MAndBProfile {
            get {
                return ResourceManager.GetString("FlightViewModel_SummaryHeader_MAndBProfile", resourceCulture);
            }
        }
        
        public static string FlightViewModel_SummaryHeader_Profiles {
            get {
                return ResourceManager.GetString("FlightViewModel_SummaryHeader_Profiles", resourceCulture);
            }
        }
        
        public static string FlightViewModel_TakeoffLimitMassLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_TakeoffLimitMassLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_TakeoffLimitMassLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_TakeoffLimitMassLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FlightViewModel_TerrainAnalysis {
            get {
                return ResourceManager.GetString("FlightViewModel_TerrainAnalysis", resourceCulture);
            }
        }
        
        public static string FlightViewModel_TripFuelLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_TripFuelLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_UserSpecifiedText {
            get {
                return ResourceManager.GetString("FlightViewModel_UserSpecifiedText", resourceCulture);
            }
        }
        
        public static string FlightViewModel_WindsLabelContent {
            get {
                return ResourceManager.GetString("FlightViewModel_WindsLabelContent", resourceCulture);
            }
        }
        
        public static string FlightViewModel_WindsLabelContent_ST {
            get {
                return ResourceManager.GetString("FlightViewModel_WindsLabelContent_ST", resourceCulture);
            }
        }
        
        public static string FuelView_ActualFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_ActualFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_ActualFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_ActualFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_AdditionalFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_AdditionalFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_AdditionalFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_AdditionalFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_Aircraft_GroupboxHeaderLabel {
            get {
                return ResourceManager.GetString("FuelView_Aircraft_GroupboxHeaderLabel", resourceCulture);
            }
        }
        
        public static string FuelView_Aircraft_Label {
            get {
                return ResourceManager.GetString("FuelView_Aircraft_Label", resourceCulture);
            }
        }
        
        public static string FuelView_AircraftDefaultFuelPolicyLabel {
            get {
                return ResourceManager.GetString("FuelView_AircraftDefaultFuelPolicyLabel", resourceCulture);
            }
        }
        
        public static string FuelView_AircraftDefaultFuelPolicyLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_AircraftDefaultFuelPolicyLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_AircraftGainLossLabel {
            get {
                return ResourceManager.GetString("FuelView_AircraftGainLossLabel", resourceCulture);
            }
        }
        
        public static string FuelView_AircraftGainLossLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_AircraftGainLossLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_AircraftLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_AircraftLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_AlternateFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_AlternateFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_AlternateFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_AlternateFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_AlternateProfileLabel {
            get {
                return ResourceManager.GetString("FuelView_AlternateProfileLabel", resourceCulture);
            }
        }
        
        public static string FuelView_AlternateProfileLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_AlternateProfileLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_BallastFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_BallastFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_ChangesNotAppliedMessage {
            get {
                return ResourceManager.GetString("FuelView_ChangesNotAppliedMessage", resourceCulture);
            }
        }
        
        public static string FuelView_ClimbProfileLabel {
            get {
                return ResourceManager.GetString("FuelView_ClimbProfileLabel", resourceCulture);
            }
        }
        
        public static string FuelView_ClimbProfileLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_ClimbProfileLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_CompanyFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_CompanyFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_CompanyFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_CompanyFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_ContingencyFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_ContingencyFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_ContingencyFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_ContingencyFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_CruiseProfileLabel {
            get {
                return ResourceManager.GetString("FuelView_CruiseProfileLabel", resourceCulture);
            }
        }
        
        public static string FuelView_CruiseProfileLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_CruiseProfileLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_DescendProfileLabel {
            get {
                return ResourceManager.GetString("FuelView_DescendProfileLabel", resourceCulture);
            }
        }
        
        public static string FuelView_DescendProfileLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_DescendProfileLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_ECONCostIndexLabel {
            get {
                return ResourceManager.GetString("FuelView_ECONCostIndexLabel", resourceCulture);
            }
        }
        
        public static string FuelView_ExtraFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_ExtraFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_ExtraFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_ExtraFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_FinalReserveFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_FinalReserveFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_FinalReserveFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_FinalReserveFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_FuelContingency_Default {
            get {
                return ResourceManager.GetString("FuelView_FuelContingency_Default", resourceCulture);
            }
        }
        
        public static string FuelView_FuelContingency_ERA {
            get {
                return ResourceManager.GetString("FuelView_FuelContingency_ERA", resourceCulture);
            }
        }
        
        public static string FuelView_FuelContingency_RCF {
            get {
                return ResourceManager.GetString("FuelView_FuelContingency_RCF", resourceCulture);
            }
        }
        
        public static string FuelView_InvalidTaxiFuel {
            get {
                return ResourceManager.GetString("FuelView_InvalidTaxiFuel", resourceCulture);
            }
        }
        
        public static string FuelView_MinimumRequiredFuelGroupboxLabel {
            get {
                return ResourceManager.GetString("FuelView_MinimumRequiredFuelGroupboxLabel", resourceCulture);
            }
        }
        
        public static string FuelView_MinimumRequiredFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_MinimumRequiredFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_MinimumRequiredFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_MinimumRequiredFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_RCFRouteValidation_WarningBox {
            get {
                return ResourceManager.GetString("FuelView_RCFRouteValidation_WarningBox", resourceCulture);
            }
        }
        
        public static string FuelView_StandardTaxiFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_StandardTaxiFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_StayInfoLabel {
            get {
                return ResourceManager.GetString("FuelView_StayInfoLabel", resourceCulture);
            }
        }
        
        public static string FuelView_TaxiFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_TaxiFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_TaxiFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_TaxiFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_TaxiInFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_TaxiInFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_TaxiInFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_TaxiInFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_TaxiOutFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_TaxiOutFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_TaxiOutFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_TaxiOutFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelView_TripFuelLabel {
            get {
                return ResourceManager.GetString("FuelView_TripFuelLabel", resourceCulture);
            }
        }
        
        public static string FuelView_TripFuelLabel_ST {
            get {
                return ResourceManager.GetString("FuelView_TripFuelLabel_ST", resourceCulture);
            }
        }
        
        public static string FuelViewModel_AdvancedSettingsLabel {
            get {
                return ResourceManager.GetString("FuelViewModel_AdvancedSettingsLabel", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_CompanyFuelPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_CompanyFuelPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_ExtraAtDestinationPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_ExtraAtDestinationPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_LandingFuelPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_LandingFuelPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_LandingMassPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_LandingMassPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_ManualFuelPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_ManualFuelPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_MaximumFuelPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_MaximumFuelPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_MinimumFuelPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_MinimumFuelPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_MissingOrUnknownFuelPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_MissingOrUnknownFuelPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_DefaultFuelPolicy_TakeoffMassPolicyValue {
            get {
                return ResourceManager.GetString("FuelViewModel_DefaultFuelPolicy_TakeoffMassPolicyValue", resourceCulture);
            }
        }
        
        public static string FuelViewModel_MissingDataText {
            get {
                return ResourceManager.GetString("FuelViewModel_MissingDataText", resourceCulture);
            }
        }
        
        public static string FuelViewModel_SimpleFuelSettingsLabel {
            get {
                return ResourceManager.GetString("FuelViewModel_SimpleFuelSettingsLabel", resourceCulture);
            }
        }
        
        public static string MainWindowViewModel_Command_CreateNewFlight {
            get {
                return ResourceManager.GetString("MainWindowViewModel_Command_CreateNewFlight", resourceCulture);
            }
        }
        
        public static string MainWindowViewModel_DisplayName {
            get {
                return ResourceManager.GetString("MainWindowViewModel_DisplayName", resourceCulture);
            }
        }
        
        public static string PDPPlanningView_CalculatePDPPointButtonText {
            get {
                return ResourceManager.GetString("PDPPlanningView_CalculatePDPPointButtonText", resourceCulture);
            }
        }
        
        public static string PDPPlanningView_IsolateAerodromeLabel {
            get {
                return ResourceManager.GetString("PDPPlanningView_IsolateAerodromeLabel", resourceCulture);
            }
        }
        
        public static string PDPPlanningView_PDPAlternateAirportLabel {
            get {
                return ResourceManager.GetString("PDPPlanningView_PDPAlternateAirportLabel", resourceCulture);
            }
        }
        
        public static string PDPPlanningView_PDPPointLabel {
            get {
                return ResourceManager.GetString("PDPPlanningView_PDPPointLabel", resourceCulture);
            }
        }
        
        public static string PDPPlanningView_PDPPointWatermarkText {
            get {
                return ResourceManager.GetString("PDPPlanningView_PDPPointWatermarkText", resourceCulture);
            }
        }
        
        public static string PopupChangeFlightLevel_Caption {
            get {
                return ResourceManager.GetString("PopupChangeFlightLevel_Caption", resourceCulture);
            }
        }
        
        public static string PopupChangeFlightLevel_Text {
            get {
                return ResourceManager.GetString("PopupChangeFlightLevel_Text", resourceCulture);
            }
        }
        
        public static string RouteCompareCommand_Shortcut_Key {
            get {
                return ResourceManager.GetString("RouteCompareCommand_Shortcut_Key", resourceCulture);
            }
        }
        
        public static string RouteCompareCommand_Title {
            get {
                return ResourceManager.GetString("RouteCompareCommand_Title", resourceCulture);
            }
        }
        
        public static string RouteCompareCommand_Tooltip {
            get {
                return ResourceManager.GetString("RouteCompareCommand_Tooltip", resourceCulture);
            }
        }
        
        public static string RouteSelectorSIDSTARView_WindowTitle {
            get {
                return ResourceManager.GetString("RouteSelectorSIDSTARView_WindowTitle", resourceCulture);
            }
        }
        
        public static string RouteView_EditRoute_EditInFastrouting {
            get {
                return ResourceManager.GetString("RouteView_EditRoute_EditInFastrouting", resourceCulture);
            }
        }
        
        public static string RouteView_Validate {
            get {
                return ResourceManager.GetString("RouteView_Validate", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_AircraftCost {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_AircraftCost", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_ATCRoute {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_ATCRoute", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_DistanceFromStart {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_DistanceFromStart", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_FlightLevel {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_FlightLevel", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_FlightTime {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_FlightTime", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_FuelCost {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_FuelCost", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_OverflightCost {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_OverflightCost", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_RemarkIcon {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_RemarkIcon", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_Remarks {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_Remarks", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_RouteSource {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_RouteSource", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_TerminalChargeCost {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_TerminalChargeCost", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_TotalCost {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_TotalCost", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_Header_TripFuel {
            get {
                return ResourceManager.GetString("RouteViewGrid_Header_TripFuel", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_PDPError_RouteHasChanged {
            get {
                return ResourceManager.GetString("RouteViewGrid_PDPError_RouteHasChanged", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_BusyIndicatorText {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_BusyIndicatorText", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_Button_Add_Text {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_Button_Add_Text", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_Button_Close_Text {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_Button_Close_Text", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_Button_GenerateRoute_Text {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_Button_GenerateRoute_Text", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_Button_Remove_Text {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_Button_Remove_Text", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_CheckBox_ForceOTS_Text {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_CheckBox_ForceOTS_Text", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_CheckBox_ForceOTS_ToolTipText {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_CheckBox_ForceOTS_ToolTipText", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_GroupBox_AvoidCountry_Header {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_GroupBox_AvoidCountry_Header", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_GroupBox_AvoidFIR_Header {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_GroupBox_AvoidFIR_Header", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_GroupBox_ConstraintOptions_Header {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_GroupBox_ConstraintOptions_Header", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_GroupBox_CostFunction_Header {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_GroupBox_CostFunction_Header", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_GroupBox_NotViaPoints_Header {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_GroupBox_NotViaPoints_Header", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_GroupBox_ViaPoints_Header {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_GroupBox_ViaPoints_Header", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_RouteServiceResponse_Failure {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_RouteServiceResponse_Failure", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_RouteServiceResponse_Success {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_RouteServiceResponse_Success", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_RouteServiceResponse_WasNull {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_RouteServiceResponse_WasNull", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_RouteServiceResponse_ZeroRoutes {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_RouteServiceResponse_ZeroRoutes", resourceCulture);
            }
        }
        
        public static string RouteViewGrid_RouteGeneration_Title {
            get {
                return ResourceManager.GetString("RouteViewGrid_RouteGeneration_Title", resourceCulture);
            }
        }
        
        public static string SelectProcedureView_MissedApproachLimitedSelectionText {
            get {
                return ResourceManager.GetString("SelectProcedureView_MissedApproachLimitedSelectionText", resourceCulture);
            }
        }
        
        public static string SpecificRouteTypeViewModel_ROUTE_COMPARE_RUNNING {
            get {
                return ResourceManager.GetString("SpecificRouteTypeViewModel_ROUTE_COMPARE_RUNNING", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_AircraftNotConfigured {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_AircraftNotConfigured", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_ATCTypeOfFlightNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_ATCTypeOfFlightNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_CenterOfGravityIsOutsideEnvelope {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_CenterOfGravityIsOutsideEnvelope", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_DestinationRouteDistanceInvalid {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_DestinationRouteDistanceInvalid", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_EnrouteTerrainAnalysisWarning {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_EnrouteTerrainAnalysisWarning", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_FlightIsInvalid {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_FlightIsInvalid", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_FlightRouteNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_FlightRouteNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_FlightSpecificationIsInvalid {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_FlightSpecificationIsInvalid", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_FLTNumberNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_FLTNumberNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_GridMoraWarning {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_GridMoraWarning", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_IsAwaitingFlightCalculation {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_IsAwaitingFlightCalculation", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_IsAwaitingGridMoraCalculation {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_IsAwaitingGridMoraCalculation", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_IsAwaitingPDPPointCalculation {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_IsAwaitingPDPPointCalculation", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_IsOfflineMode {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_IsOfflineMode", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_IsReclearanceFlight {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_IsReclearanceFlight", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_MelWarning {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_MelWarning", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_MinimumRequiredFuelNotMet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_MinimumRequiredFuelNotMet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_NoFlightlog {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_NoFlightlog", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_NotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_NotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_OutsideAirTemperatureWarning {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_OutsideAirTemperatureWarning", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_PDPFuelPackageNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_PDPFuelPackageNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_PDPPointNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_PDPPointNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_PDPRouteNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_PDPRouteNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_PDPTimePackageNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_PDPTimePackageNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_PilotNotSet {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_PilotNotSet", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_RequiredAdditionalFuelWarning {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_RequiredAdditionalFuelWarning", resourceCulture);
            }
        }
        
        public static string WhyCantIDispatch_RunwayAnalysisWarning {
            get {
                return ResourceManager.GetString("WhyCantIDispatch_RunwayAnalysisWarning", resourceCulture);
            }
        }
    }
}
