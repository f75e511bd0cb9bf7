using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>Collection of descend profiles.</summary>
    /// 
    /// <date>2017/09/12</date>
    /// <version>v0.2</version>
    public class EAircraftDescendProfileList : EAircraftProfileList<IEAircraftDescendProfile>
    {
        /// <summary> Default constructor.</summary>
        /// 
        /// <date>2017/09/12</date>
        /// <version>v0.2</version>
        public EAircraftDescendProfileList() : base()
        {

        }
    }
}
