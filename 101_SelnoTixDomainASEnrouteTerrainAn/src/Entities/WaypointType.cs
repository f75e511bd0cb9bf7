/*
 * Lists waypoint type codes; zero is AS, so an unset field reads as AS.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum WaypointType
    {
        AS = 0,
        D = 1,
        DB = 2,
        E = 3,
        EA = 4,
        ER = 5,
        P = 6,
        PA = 7,
        PE = 8,
        UF = 9
    }
}
