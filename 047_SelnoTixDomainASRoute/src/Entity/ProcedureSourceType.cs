namespace SelnoTix.Domain.ASRoute.Entity
{
    /// <summary>
    /// Where the SID or STAR of a route came from (see SidStarSource).
    /// </summary>
    public enum ProcedureSourceType
    {
        None,
        Unassigned,
        NotSelected,
        FromSource,
        AutoSelected,
        ManuallySelected,
        Database = 6,
        FlightPlan = 7,
        Unknown = 8,
        // the procedure as the ATC route (the flight plan) has it (the route data controllers)
        AtcRoute = FlightPlan,
        // FlightPlanning's route names.
        AutoSelect = AutoSelected,
        Manual = ManuallySelected,
        // FlightPlanning's procedure selection: the user's pick, the user's "no SID/STAR", none given
        USER = ManuallySelected,
        USER_REMOVED = NotSelected,
        NOT_SET = Unassigned
    }
}
