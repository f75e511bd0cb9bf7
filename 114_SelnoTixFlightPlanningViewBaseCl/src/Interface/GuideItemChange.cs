namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    /// <summary>
    /// Direction of a requested move between guide steps.
    /// </summary>
    public enum GuideItemChange
    {
        Next,
        Previous,
        // 112's guide names.
        NextItem = Next,
        PreviousItem = Previous
    }
}
