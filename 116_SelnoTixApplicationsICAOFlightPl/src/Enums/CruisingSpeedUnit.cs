/*
 * Lists the single-letter codes for a cruising speed's unit.
 */
namespace SelnoTix.Applications.ICAOFlightPlanningLite.Enums
{
    public enum CruisingSpeedUnit
    {
        K,
        N,
        M
    }
}
