namespace SelnoTix.FlightPlanningViewBaseClasses.Messages
{
    /// <summary>
    /// User's choice when asked about unsaved work.
    /// </summary>
    public enum MessageResult
    {
        Cancel,

        Save,

        // The answers of FlightPlanning's confirmation dialogs (web views and their view models).
        Yes,
        No,
        OK = Yes,
        Ok = Yes
    }
}
