/*
 * Specializes the profile list for structure profiles and starts it with an empty list.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.Aircraft
{
    public class EAircraftStructureProfileList : EAircraftProfileList<EAircraftStructureProfile>
    {
        public EAircraftStructureProfileList() : base()
        {
            // Replaces whatever the base constructor assigned with a new empty list of the
            // concrete profile type.
            profileList = new List<EAircraftStructureProfile>();
        }
    }
}
