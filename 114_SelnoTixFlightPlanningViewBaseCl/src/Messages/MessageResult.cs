namespace SelnoTix.FlightPlanningViewBaseClasses.Messages
{
    /// <summary>
    /// User's choice when asked about unsaved work.
    /// </summary>
    public enum MessageResult
    {
        Cancel,

        Save
    }
}
