namespace SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler
{
    /// <summary>
    /// Categories of notification e-mail sent when a scheduled flight fails to upload
    /// automatically.
    /// </summary>
    public enum ASEmailTypes
    {
        UnknownError,
        NoFir,
        InvalidFMS,
        StatusManual,
        SingleEngineOpsError,
        OATLimit,
        NoValidRouteDistance,
        NoValidWaypointsDistance,
        FillingError,
        PrevRejected,
        NoPilot,
        Mel,
        NoAcft,
        NoAlt1,
        NoAlt1Route,
        NoAlt2,
        NoAlt2Route,
        NoAutoUpload,
        NoEra,
        NoPax,
        NoRoute,
        NoValidRoute,
        NoWind,
        Offload,
        Overload,
        Syntax,
        Underfuel,
        EnrouteTerrainAnalysisDecreasedTakeoffMassLimit,
        EnrouteTerrainAnalysisError
    }
}
