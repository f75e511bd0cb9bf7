namespace SelnoTix.Domain.DraftFlight
{
    /// <summary>
    /// NoError is the first member and so the default value.
    /// </summary>
    public enum ESaveCommandReturnType
    {
        NoError,
        FlightLogNull,
        FlightPlanError,
        // FlightPlanning's names: the ARINC 633 plan was not made; no flight log to save the draft from
        ErrorSavingToArinc633 = FlightPlanError,
        ErrorSavingToMetadata = FlightLogNull
    }
}
