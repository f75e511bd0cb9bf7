/*
 * Shared corporate location for an account that also carries a group name, exposed read-only.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation.Location.Derived_Location_types
{
    public class MCommandHandlerLocation : MSharedCorporateLocation
    {

        /// <summary>
        /// Stored unchanged; null or empty names are accepted.
        /// </summary>
        private string m_GroupName;
        public MCommandHandlerLocation(IAccount account, string groupName) : base(account)
        {
            m_GroupName = groupName;
        }

        public string GroupName {
            get { return m_GroupName; }
        }
    }
}
