using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>List of landing profiles.</summary>
    /// 
    /// <date>2017/09/12</date>
    /// <version>v0.2</version>
    public class EAircraftLandingProfileList : EAircraftProfileList<EAircraftLandingProfile>
    {
        /// <summary> Default constructor.</summary>
        /// 
        /// <date>2017/09/12</date>
        /// <version>v0.2</version>
        public EAircraftLandingProfileList() : base()
        {

        }
    }
}
