/*
 * An ECrewMember subclass adding no members; construction runs ECrewMember's defaults.
 */
namespace SelnoTix.Domain.Crew
{
    public class ECustomCrewMember : ECrewMember
    {
        public ECustomCrewMember()
        {
        }
    }
}
