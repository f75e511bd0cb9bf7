namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis
{
    /// <summary>
    /// Keys for the messages stored on a result, separating the result's own messages from those
    /// passed on from the service.
    /// </summary>
    public enum EnrouteTerrainAnalysisResultMessageTypes
    {
        EnrouteTerrainAnalysisResultMessage,
        EnrouteTerrainAnalysisServiceMessage,
        EnrouteTerrains,
        Takeoff,
        // The log message that FlightPlanning's driftdown page hints at; its Message is the analysis' result message.
        LogMessage,
        Message = EnrouteTerrainAnalysisResultMessage,
    }
}
