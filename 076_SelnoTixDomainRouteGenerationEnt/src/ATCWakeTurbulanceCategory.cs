/*
 * Lists wake turbulence categories; numbers follow declaration order rather than size, so Heavy is
 * 1 and Medium is 2.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum ATCWakeTurbulanceCategory
    {
        Light,
        Heavy,
        Medium,
        Super
    }
}
