/*
 * A location in the shared corporate area, tied to an account and, when built from a user, to that
 * user. Its flags mark it as shared corporate only, and it always reports itself valid.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    /// <summary>
    /// Equality is inherited from MLocation, so any two instances of this exact type are equal
    /// whatever their account or user.
    /// </summary>
    public class MSharedCorporateLocation : MLocation
    {
        private IAccount m_Account;
        private IUser m_User;

        public MSharedCorporateLocation( IAccount account)
            : base()
        {
            // account may be null
            m_Account = account;
            m_User = null;
        }

        public MSharedCorporateLocation( IUser user ) : base()
        {
            // The user's current account is read once here and kept.
            m_Account = user.CurrentAccount;
            m_User    = user;
        }

        public IUser User
        {
            get { return m_User; }
        }
        public override bool IsDefaultLocation
        { get { return false; } }

        public override bool IsGlobalLocation
        { get { return false; } }

        public override bool IsUserLocation
        { get { return false; } }

        public override bool IsSharedCorporateLocation
        { get { return true; } }

        public override bool IsComplexLocation
        { get { return false; } }

        public override bool IsConfigurationLocation
        { get { return false; } }

        public override bool IsValid
        { get { return true; } }

        public virtual IAccount Account { get { return m_Account; } } 
    }
}
