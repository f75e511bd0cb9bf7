/*
 * Lists crew roles; Pilot is 0 and therefore the default.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum CrewType
    {
        Pilot,
        FirstOfficer,
        CabbinAttendant,
        AdditionalCrewMember
    }
}
