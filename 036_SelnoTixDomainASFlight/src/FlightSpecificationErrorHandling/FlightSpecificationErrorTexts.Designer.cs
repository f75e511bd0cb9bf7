namespace SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling {
    /// <summary>
    ///   En stærkt typet ressourceklasse til opslag af lokaliserede strenge osv.
    /// </summary>
    // Denne klasse blev automatisk genereret af StronglyTypedResourceBuilder
    // via et værktøj som ResGen eller Visual Studio.
    // Hvis du vil tilføje eller fjerne et medlem, skal du redigere .ResX-filen
    // og derefter genkøre ResGen med /str-indstillingen, eller du skal genbygge dit VS-projekt.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class FlightSpecificationErrorTexts {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal FlightSpecificationErrorTexts() {
        }
        
        /// <summary>
        ///   Returnerer den cachelagrede ResourceManager-instans, der bruges af denne klasse.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if ((resourceMan == null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling.Fl" +
                            "ightSpecificationErrorTexts", typeof(FlightSpecificationErrorTexts).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Tilsidesætter den aktuelle tråds CurrentUICulture-egenskab for alle
        ///   ressourceopslag ved hjælp af denne stærkt typede ressourceklasse.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error building next leg specification.
        /// </summary>
        public static string ErrorBuildingNextLegSpecification {
            get {
                return ResourceManager.GetString("ErrorBuildingNextLegSpecification", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error calculating flight level for cheapest route to alternate 1.
        /// </summary>
        public static string ErrorCalculatingFlightLevelForCheapestRouteToAlternate1 {
            get {
                return ResourceManager.GetString("ErrorCalculatingFlightLevelForCheapestRouteToAlternate1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error calculating flight level for cheapest route to alternate 2.
        /// </summary>
        public static string ErrorCalculatingFlightLevelForCheapestRouteToAlternate2 {
            get {
                return ResourceManager.GetString("ErrorCalculatingFlightLevelForCheapestRouteToAlternate2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error calculating flight level for cheapest route to destination.
        /// </summary>
        public static string ErrorCalculatingFlightLevelForCheapestRouteToDestination {
            get {
                return ResourceManager.GetString("ErrorCalculatingFlightLevelForCheapestRouteToDestination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error calculating flight level for cheapest route to takeoff alternate.
        /// </summary>
        public static string ErrorCalculatingFlightLevelForCheapestRouteToTakeOffAlternate {
            get {
                return ResourceManager.GetString("ErrorCalculatingFlightLevelForCheapestRouteToTakeOffAlternate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error continue to preparetocalculate.
        /// </summary>
        public static string ErrorContinueToPrepareToCalculate {
            get {
                return ResourceManager.GetString("ErrorContinueToPrepareToCalculate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error figuring out if upload is possible.
        /// </summary>
        public static string ErrorFiguringOutIfUploadIsPossible {
            get {
                return ResourceManager.GetString("ErrorFiguringOutIfUploadIsPossible", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error finding cheapest route to alternate 1.
        /// </summary>
        public static string ErrorFindingCheapestRouteToAlternate1 {
            get {
                return ResourceManager.GetString("ErrorFindingCheapestRouteToAlternate1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error finding cheapest route to alternate 2.
        /// </summary>
        public static string ErrorFindingCheapestRouteToAlternate2 {
            get {
                return ResourceManager.GetString("ErrorFindingCheapestRouteToAlternate2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error finding cheapest route to destination.
        /// </summary>
        public static string ErrorFindingCheapestRouteToDestination {
            get {
                return ResourceManager.GetString("ErrorFindingCheapestRouteToDestination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error Finding Cheapest route to takeoff alternate.
        /// </summary>
        public static string ErrorFindingCheapestRouteToTakeOffAlternate {
            get {
                return ResourceManager.GetString("ErrorFindingCheapestRouteToTakeOffAlternate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error finding non valid routes.
        /// </summary>
        public static string ErrorFindingNonValidRoutes {
            get {
                return ResourceManager.GetString("ErrorFindingNonValidRoutes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error fmsproviders.
        /// </summary>
        public static string ErrorFMSProviders {
            get {
                return ResourceManager.GetString("ErrorFMSProviders", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing aircraft.
        /// </summary>
        public static string ErrorInitializingAircraft {
            get {
                return ResourceManager.GetString("ErrorInitializingAircraft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing aircraft masslimits.
        /// </summary>
        public static string ErrorInitializingAircraftMassLimits {
            get {
                return ResourceManager.GetString("ErrorInitializingAircraftMassLimits", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing airports.
        /// </summary>
        public static string ErrorInitializingAirports {
            get {
                return ResourceManager.GetString("ErrorInitializingAirports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing and setting aircraft configuration.
        /// </summary>
        public static string ErrorInitializingAndSettingAircraftConfiguration {
            get {
                return ResourceManager.GetString("ErrorInitializingAndSettingAircraftConfiguration", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing cargoluggage.
        /// </summary>
        public static string ErrorInitializingCargoLuggage {
            get {
                return ResourceManager.GetString("ErrorInitializingCargoLuggage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing cargoweight.
        /// </summary>
        public static string ErrorInitializingCargoWeight {
            get {
                return ResourceManager.GetString("ErrorInitializingCargoWeight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing crew.
        /// </summary>
        public static string ErrorInitializingCrew {
            get {
                return ResourceManager.GetString("ErrorInitializingCrew", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing distributed cargoluggage.
        /// </summary>
        public static string ErrorInitializingDistributedCargoLuggage {
            get {
                return ResourceManager.GetString("ErrorInitializingDistributedCargoLuggage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing ETOPSCircles.
        /// </summary>
        public static string ErrorInitializingETOPSCircles {
            get {
                return ResourceManager.GetString("ErrorInitializingETOPSCircles", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing flightrules.
        /// </summary>
        public static string ErrorInitializingFlightRules {
            get {
                return ResourceManager.GetString("ErrorInitializingFlightRules", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing fuel and fuelpolicy.
        /// </summary>
        public static string ErrorInitializingFuelAndFuelPolicy {
            get {
                return ResourceManager.GetString("ErrorInitializingFuelAndFuelPolicy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing landingmasslimitCBUploaded.
        /// </summary>
        public static string ErrorInitializingLandingMassLimitCBUploaded {
            get {
                return ResourceManager.GetString("ErrorInitializingLandingMassLimitCBUploaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing landingmasslimitrunwayanalysis.
        /// </summary>
        public static string ErrorInitializingLandingMassLimitRunwayAnalysis {
            get {
                return ResourceManager.GetString("ErrorInitializingLandingMassLimitRunwayAnalysis", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing landingmasslimitstructural.
        /// </summary>
        public static string ErrorInitializingLandingMassLimitStructural {
            get {
                return ResourceManager.GetString("ErrorInitializingLandingMassLimitStructural", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing landingmasslimituserspecified.
        /// </summary>
        public static string ErrorInitializingLandingMassLimitUserSpecified {
            get {
                return ResourceManager.GetString("ErrorInitializingLandingMassLimitUserSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing pax.
        /// </summary>
        public static string ErrorInitializingPax {
            get {
                return ResourceManager.GetString("ErrorInitializingPax", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing paxwithstandardluggage.
        /// </summary>
        public static string ErrorInitializingPaxWithStandardLuggage {
            get {
                return ResourceManager.GetString("ErrorInitializingPaxWithStandardLuggage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing payload received from FLT.
        /// </summary>
        public static string ErrorInitializingPayloadReceivedFromFLT {
            get {
                return ResourceManager.GetString("ErrorInitializingPayloadReceivedFromFLT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing reclearanceinflight.
        /// </summary>
        public static string ErrorInitializingReclearanceInFlight {
            get {
                return ResourceManager.GetString("ErrorInitializingReclearanceInFlight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing runways.
        /// </summary>
        public static string ErrorInitializingRunways {
            get {
                return ResourceManager.GetString("ErrorInitializingRunways", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing sheduled flight cargo luggage weight.
        /// </summary>
        public static string ErrorInitializingSheduledFlightCargoLuggageWeight {
            get {
                return ResourceManager.GetString("ErrorInitializingSheduledFlightCargoLuggageWeight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing sheduled flight standard payload.
        /// </summary>
        public static string ErrorInitializingSheduledFlightStandardPayload {
            get {
                return ResourceManager.GetString("ErrorInitializingSheduledFlightStandardPayload", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing takeoffmasslimitCBUploaded.
        /// </summary>
        public static string ErrorInitializingTakeOffMassLimitCBUploaded {
            get {
                return ResourceManager.GetString("ErrorInitializingTakeOffMassLimitCBUploaded", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing takeoffmasslimitdriftdownanalysis.
        /// </summary>
        public static string ErrorInitializingTakeOffMassLimitDriftdownAnalysis {
            get {
                return ResourceManager.GetString("ErrorInitializingTakeOffMassLimitDriftdownAnalysis", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing takeoffmasslimitrunwayanalysis.
        /// </summary>
        public static string ErrorInitializingTakeOffMassLimitRunwayAnalysis {
            get {
                return ResourceManager.GetString("ErrorInitializingTakeOffMassLimitRunwayAnalysis", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing takeoffmasslimitstructural.
        /// </summary>
        public static string ErrorInitializingTakeOffMassLimitStructural {
            get {
                return ResourceManager.GetString("ErrorInitializingTakeOffMassLimitStructural", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing takeoffmasslimituserspecified.
        /// </summary>
        public static string ErrorInitializingTakeOffMassLimitUserSpecified {
            get {
                return ResourceManager.GetString("ErrorInitializingTakeOffMassLimitUserSpecified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing userspecifieddom.
        /// </summary>
        public static string ErrorInitializingUserspecifiedDOM {
            get {
                return ResourceManager.GetString("ErrorInitializingUserspecifiedDOM", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing zerofuelmasscalculatedfromFLT.
        /// </summary>
        public static string ErrorInitializingZeroFuelMassCalculatedFromFLT {
            get {
                return ResourceManager.GetString("ErrorInitializingZeroFuelMassCalculatedFromFLT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error initializing zerofuelmassRecievedFromFlt.
        /// </summary>
        public static string ErrorInitializingZeroFuelMassRecievedFromFLT {
            get {
                return ResourceManager.GetString("ErrorInitializingZeroFuelMassRecievedFromFLT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error parsing aircraftPayloadWeight.
        /// </summary>
        public static string ErrorParsingAircraftFuelBurnDeviation {
            get {
                return ResourceManager.GetString("ErrorParsingAircraftFuelBurnDeviation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error parsing aircraft speed deviation.
        /// </summary>
        public static string ErrorParsingAircraftSpeedDeviation {
            get {
                return ResourceManager.GetString("ErrorParsingAircraftSpeedDeviation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error precalculate flight.
        /// </summary>
        public static string ErrorPrecalculateFlight {
            get {
                return ResourceManager.GetString("ErrorPrecalculateFlight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error reading FLTDOF.
        /// </summary>
        public static string ErrorReadingFLTDOF {
            get {
                return ResourceManager.GetString("ErrorReadingFLTDOF", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error reading FLTSTD.
        /// </summary>
        public static string ErrorReadingFLTSTD {
            get {
                return ResourceManager.GetString("ErrorReadingFLTSTD", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting adequateairports.
        /// </summary>
        public static string ErrorSettingAdequateAirports {
            get {
                return ResourceManager.GetString("ErrorSettingAdequateAirports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting aircraftcruiseprofile.
        /// </summary>
        public static string ErrorSettingAircraftCruiseProfile {
            get {
                return ResourceManager.GetString("ErrorSettingAircraftCruiseProfile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting alternatefuel.
        /// </summary>
        public static string ErrorSettingAlternateFuel {
            get {
                return ResourceManager.GetString("ErrorSettingAlternateFuel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting applicationversion.
        /// </summary>
        public static string ErrorSettingApplicationVersion {
            get {
                return ResourceManager.GetString("ErrorSettingApplicationVersion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting approach.
        /// </summary>
        public static string ErrorSettingApproach {
            get {
                return ResourceManager.GetString("ErrorSettingApproach", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting approach fuel.
        /// </summary>
        public static string ErrorSettingApproachFuel {
            get {
                return ResourceManager.GetString("ErrorSettingApproachFuel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting ATCItem18.
        /// </summary>
        public static string ErrorSettingATCItem18 {
            get {
                return ResourceManager.GetString("ErrorSettingATCItem18", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting ATCremarks.
        /// </summary>
        public static string ErrorSettingATCRemarks {
            get {
                return ResourceManager.GetString("ErrorSettingATCRemarks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting ATCroute.
        /// </summary>
        public static string ErrorSettingATCRoute {
            get {
                return ResourceManager.GetString("ErrorSettingATCRoute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting ATCTypeOfFlight.
        /// </summary>
        public static string ErrorSettingATCTypeOfFlight {
            get {
                return ResourceManager.GetString("ErrorSettingATCTypeOfFlight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting autoManualStatus.
        /// </summary>
        public static string ErrorSettingAutoManualStatus {
            get {
                return ResourceManager.GetString("ErrorSettingAutoManualStatus", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting avoidcountry.
        /// </summary>
        public static string ErrorSettingAvoidCountry {
            get {
                return ResourceManager.GetString("ErrorSettingAvoidCountry", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting avoidFIR.
        /// </summary>
        public static string ErrorSettingAvoidFIR {
            get {
                return ResourceManager.GetString("ErrorSettingAvoidFIR", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting commercialflightnumber.
        /// </summary>
        public static string ErrorSettingCommercialFlightNumber {
            get {
                return ResourceManager.GetString("ErrorSettingCommercialFlightNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting contingencyFuel.
        /// </summary>
        public static string ErrorSettingContingencyFuel {
            get {
                return ResourceManager.GetString("ErrorSettingContingencyFuel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting flightspecification dispatcher.
        /// </summary>
        public static string ErrorSettingDispatcher {
            get {
                return ResourceManager.GetString("ErrorSettingDispatcher", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting driftdownairports.
        /// </summary>
        public static string ErrorSettingDriftdownAirports {
            get {
                return ResourceManager.GetString("ErrorSettingDriftdownAirports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting ERAdata.
        /// </summary>
        public static string ErrorSettingERAData {
            get {
                return ResourceManager.GetString("ErrorSettingERAData", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting flightlevel.
        /// </summary>
        public static string ErrorSettingFlightLevel {
            get {
                return ResourceManager.GetString("ErrorSettingFlightLevel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting flightlevellimit.
        /// </summary>
        public static string ErrorSettingFlightLevelLimit {
            get {
                return ResourceManager.GetString("ErrorSettingFlightLevelLimit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting flightleveloptimization.
        /// </summary>
        public static string ErrorSettingFlightLevelOptimization {
            get {
                return ResourceManager.GetString("ErrorSettingFlightLevelOptimization", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting flightnumberandATCCallsign.
        /// </summary>
        public static string ErrorSettingFlightNumberAndATCCallsign {
            get {
                return ResourceManager.GetString("ErrorSettingFlightNumberAndATCCallsign", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting fuelpolicy.
        /// </summary>
        public static string ErrorSettingFuelParameters {
            get {
                return ResourceManager.GetString("ErrorSettingFuelParameters", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting localtime.
        /// </summary>
        public static string ErrorSettingLocalTime {
            get {
                return ResourceManager.GetString("ErrorSettingLocalTime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting localtimeforairports.
        /// </summary>
        public static string ErrorSettingLocalTimeForAirports {
            get {
                return ResourceManager.GetString("ErrorSettingLocalTimeForAirports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting masslimitlanding.
        /// </summary>
        public static string ErrorSettingMaxLandingMass {
            get {
                return ResourceManager.GetString("ErrorSettingMaxLandingMass", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting masslimittakeoff.
        /// </summary>
        public static string ErrorSettingMaxTakeOffMass {
            get {
                return ResourceManager.GetString("ErrorSettingMaxTakeOffMass", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting MELrestrictions.
        /// </summary>
        public static string ErrorSettingMELRestrictions {
            get {
                return ResourceManager.GetString("ErrorSettingMELRestrictions", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting passthroughconvalues from customer.
        /// </summary>
        public static string ErrorSettingPassthroughValuesFromCustomer {
            get {
                return ResourceManager.GetString("ErrorSettingPassthroughValuesFromCustomer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting PDPplanning.
        /// </summary>
        public static string ErrorSettingPDPPlanning {
            get {
                return ResourceManager.GetString("ErrorSettingPDPPlanning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting RCFAirports.
        /// </summary>
        public static string ErrorSettingRCFAirports {
            get {
                return ResourceManager.GetString("ErrorSettingRCFAirports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting route.
        /// </summary>
        public static string ErrorSettingRoute {
            get {
                return ResourceManager.GetString("ErrorSettingRoute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting scheduleguid.
        /// </summary>
        public static string ErrorSettingScheduleGuid {
            get {
                return ResourceManager.GetString("ErrorSettingScheduleGuid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting scheduleInteger.
        /// </summary>
        public static string ErrorSettingScheduleInteger {
            get {
                return ResourceManager.GetString("ErrorSettingScheduleInteger", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting SID.
        /// </summary>
        public static string ErrorSettingSID {
            get {
                return ResourceManager.GetString("ErrorSettingSID", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting single engine ops data.
        /// </summary>
        public static string ErrorSettingSingleEngineOpsData {
            get {
                return ResourceManager.GetString("ErrorSettingSingleEngineOpsData", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting StandardAlternateATCroutes.
        /// </summary>
        public static string ErrorSettingStandardAlternateATCRoutes {
            get {
                return ResourceManager.GetString("ErrorSettingStandardAlternateATCRoutes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting StandardRoutetodestination.
        /// </summary>
        public static string ErrorSettingStandardRouteToDestination {
            get {
                return ResourceManager.GetString("ErrorSettingStandardRouteToDestination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting STAR.
        /// </summary>
        public static string ErrorSettingSTAR {
            get {
                return ResourceManager.GetString("ErrorSettingSTAR", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting STD.
        /// </summary>
        public static string ErrorSettingSTD {
            get {
                return ResourceManager.GetString("ErrorSettingSTD", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting takeoff weight in ATCremarks.
        /// </summary>
        public static string ErrorSettingTakeOffWeightInATCRemarks {
            get {
                return ResourceManager.GetString("ErrorSettingTakeOffWeightInATCRemarks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting taxiinfuel.
        /// </summary>
        public static string ErrorSettingTaxiInFuel {
            get {
                return ResourceManager.GetString("ErrorSettingTaxiInFuel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting taxiintime.
        /// </summary>
        public static string ErrorSettingTaxiInTime {
            get {
                return ResourceManager.GetString("ErrorSettingTaxiInTime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting taxioutfuel.
        /// </summary>
        public static string ErrorSettingTaxiOutFuel {
            get {
                return ResourceManager.GetString("ErrorSettingTaxiOutFuel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting taxiouttime.
        /// </summary>
        public static string ErrorSettingTaxiOutTime {
            get {
                return ResourceManager.GetString("ErrorSettingTaxiOutTime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting unique id.
        /// </summary>
        public static string ErrorSettingUniqueId {
            get {
                return ResourceManager.GetString("ErrorSettingUniqueId", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting uploadreason.
        /// </summary>
        public static string ErrorSettingUploadReason {
            get {
                return ResourceManager.GetString("ErrorSettingUploadReason", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error setting anvendSIDSTARIATC.
        /// </summary>
        public static string ErrorSettingUseSIDSTARInATC {
            get {
                return ResourceManager.GetString("ErrorSettingUseSIDSTARInATC", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error unable to find aircraft for user.
        /// </summary>
        public static string ErrorUnableToFindAircraftForUser {
            get {
                return ResourceManager.GetString("ErrorUnableToFindAircraftForUser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error updating runways for cheapest route to alternate 1.
        /// </summary>
        public static string ErrorUpdatingRunwaysForCheapestRouteToAlternate1 {
            get {
                return ResourceManager.GetString("ErrorUpdatingRunwaysForCheapestRouteToAlternate1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error updating runways for cheapest route to alternate 2.
        /// </summary>
        public static string ErrorUpdatingRunwaysForCheapestRouteToAlternate2 {
            get {
                return ResourceManager.GetString("ErrorUpdatingRunwaysForCheapestRouteToAlternate2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error updating runways for cheapest route to destination.
        /// </summary>
        public static string ErrorUpdatingRunwaysForCheapestRouteToDestination {
            get {
                return ResourceManager.GetString("ErrorUpdatingRunwaysForCheapestRouteToDestination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Error updating runways for cheapest route to takeoff alternate.
        /// </summary>
        public static string ErrorUpdatingRunwaysForCheapestRouteToTakeOffAlternate {
            get {
                return ResourceManager.GetString("ErrorUpdatingRunwaysForCheapestRouteToTakeOffAlternate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Flight specification is not valid.
        /// </summary>
        public static string FlightSpecificationIsInvalid {
            get {
                return ResourceManager.GetString("FlightSpecificationIsInvalid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Skal være tom eller 4 bogstaver.
        /// </summary>
        public static string InvalidATCItem18Field {
            get {
                return ResourceManager.GetString("InvalidATCItem18Field", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Søger efter en lokaliseret streng, der svarer til Ikke Sat.
        /// </summary>
        public static string NotSet {
            get {
                return ResourceManager.GetString("NotSet", resourceCulture);
            }
        }
    }
}
