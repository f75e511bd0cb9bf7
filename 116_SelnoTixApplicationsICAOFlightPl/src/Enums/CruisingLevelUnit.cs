/*
 * Lists the single-letter codes for a cruising level's unit.
 */
namespace SelnoTix.Applications.ICAOFlightPlanningLite.Enums
{
    public enum CruisingLevelUnit
    {
        F,
        A,
        S,
        M,
        V
    }
}
