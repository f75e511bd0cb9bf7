/*
 * Specializes the generic aircraft profile list to hold climb profiles and adds no behavior of its
 * own.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    public class EAircraftClimbProfileList : EAircraftProfileList<IEAircraftClimbProfile>
    {
        public EAircraftClimbProfileList():base()
        {
        }
    }
}
