/*
 * Lists the single-letter codes that select a flight type.
 */
namespace SelnoTix.Applications.ICAOFlightPlanningLite.Enums
{
    public enum TypeOfFlight
    {
        S,
        N,
        G,
        M,
        X
    }
}
