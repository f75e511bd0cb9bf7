/*
 * The guide's two step directions; the Item-suffixed names share their values.
 */
namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public enum GuideItemChange
    {
        Next,
        Previous,
        // FlightPlanning's guide names.
        NextItem = Next,
        PreviousItem = Previous
    }
}
