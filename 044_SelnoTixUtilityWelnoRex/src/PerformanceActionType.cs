/*
 * Names the steps whose duration can be recorded. Stop matches an open action by this value, and
 * the report prints its name for non-comment steps. Several later members are set equal to earlier
 * ones, so they are the same value under a second name.
 */
namespace SelnoTix.Utility.WelnoRex
{
    public enum PerformanceActionType
    {
        Comment,
        PPS8Starting,
        NewFlightPlan,
        OpenFlightPlan,
        CloneFlightPlan,
        DraftFlightPlan,
        OpenFlightPlanToCBUploaded,
        SelectDestAirport,
        FlightDataViewChangePax,
        MassBalanceViewChangePax,
        MassBalanceViewChangeTotalPax,
        DispatchFlight,
        UploadToCrewbriefing,
        ATCFiling,
        OpenFlightLogInExternalPDFReader,
        UploadLoadSheedData,
        UploadSingleEngineData,
        UploadRaimPredictionData,
        PerformForceCalculation,
        PerformMainCalculation,
        PerformDispatchCalculation,
        PerformSingleEngineCalculation,
        PerformGridMoreCalculation,
        ApplyDefaultValues,
        BootStrapping,
        /// <summary>
        /// These explicit numbers repeat the implicit count, since BootStrapping is 24, so
        /// inserting a member above them would give two names the same value.
        /// </summary>
        PerformMainCalculationEvaluateFlightConsole = 25,
        PerformMainCalculationFlightCharacteristicCalculation = 26,
        PerformMainCalculationPPSExeCalculationRunner = 27,
        ReusePreviousResult = 28,
        AutomaticRouteSelection = 29,
        BuildLog,
        Intermediate,
        SelectPax,
        SelectTotalPax,
        UploadFlight,
        UploadFlightToCB_Total,
        // FlightPlanning's actions; the report prints the name, so they are not aliases of the older ones.
        General,
        Other,
        EditFlight,
        SelectStatusChangeDestinationAirportFlightData,
        MassAndBalance,
        /// <summary>
        /// Each of these shares its value with the member on the right, so stopping
        /// UploadFlightToCB ends an action started as UploadToCrewbriefing; for a shared value, the
        /// enum rules do not fix which name ToString prints.
        /// </summary>
        UploadFlightToCB = UploadToCrewbriefing,
        CrewBriefingUploadLoadSheet = UploadLoadSheedData,
        CrewBriefingUploadSingleEngineOps = UploadSingleEngineData,
        CrewBriefingUploadRaimPrediction = UploadRaimPredictionData,
        SingleEngineOps = PerformSingleEngineCalculation,
        GridMoraCheck = PerformGridMoreCalculation,
        UploadFlightToAMEXSY = ATCFiling,
        // FlightPlanning's module names.
        NewFlight = NewFlightPlan,
        CloneFlight = CloneFlightPlan,
        UploadToCrewBriefing = UploadToCrewbriefing,
        // the dispatch's crew briefing upload, which the flight data controller stops when the upload is done
        Upload = UploadFlightToCB_Total
    }
}
