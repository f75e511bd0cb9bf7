/*
 * Lists the single-letter codes for a wake turbulence category.
 */
namespace SelnoTix.Applications.ICAOFlightPlanningLite.Enums
{
    public enum WakeTurbulenceCategory
    {
        L,
        M,
        H
    }
}
