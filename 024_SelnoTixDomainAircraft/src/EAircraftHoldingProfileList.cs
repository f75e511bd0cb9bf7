using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>List of holding profiles.</summary>
    /// 
    /// <date>2017/09/12</date>
    /// <version>v0.2</version>
    public class EAircraftHoldingProfileList : EAircraftProfileList<EAircraftHoldingProfile>
    {
        /// <summary> Default constructor.</summary>
        /// 
        /// <date>2017/09/12</date>
        /// <version>v0.2</version>
        public EAircraftHoldingProfileList() : base()
        {

        }
    }
}
