/*
 * Lists the single-letter codes that select a flight rule.
 */
namespace SelnoTix.Applications.ICAOFlightPlanningLite.Enums
{
    public enum FlightRule
    {
        I,
        V,
        Y,
        Z
    }
}
