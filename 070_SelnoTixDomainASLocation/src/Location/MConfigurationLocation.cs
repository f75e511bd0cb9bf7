using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation.Location
{
    /// <summary>
    /// Location bound to one user account. It reports itself as a configuration location only, and is
    /// valid only while an account is held.
    /// </summary>
    public class MConfigurationLocation : MLocation
    {
        private IAccount m_Account;     // Userlevel location

        /// <summary>
        /// A null account is accepted here; check IsValid before using the location.
        /// </summary>
        public MConfigurationLocation(IAccount account)
        {
            m_Account = account;
        }

        public IAccount Account
        {
            get { return m_Account; }
        }

        public override bool IsGlobalLocation
        {
            get { return false; }
        }
        public override bool IsUserLocation
        {
            get { return false; }
        }
        public override bool IsSharedCorporateLocation
        {
            get { return false; }
        }
        public override bool IsDefaultLocation
        {
            get { return false; }
        }
        public override bool IsComplexLocation
        {
            get { return false; }
        }
        public override bool IsConfigurationLocation
        {
            get { return true; }
        }
        public override bool IsValid
        {
            get { return m_Account != null; }
        }
    }
}
