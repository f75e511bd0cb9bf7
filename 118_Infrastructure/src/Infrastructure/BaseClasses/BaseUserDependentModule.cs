/*
 * Base for modules tied to one user. The constructor that takes a user sets the module's Key from
 * the user's current account name, which satisfies IUniqueDataModule. Setting IsUserLoggedIn
 * notifies subscribers through UserLoggedInStatusChanged.
 */
using ASInterfaces.UserInterfaces;
using System;

namespace Infrastructure.BaseClasses
{
    public abstract class BaseUserDependentModule : ModuleBase, SelnoTix.UIInfrastructure.Interfaces.IUserDependentModule, IUniqueDataModule
    {
        public EventHandler UserLoggedInStatusChanged;
        private IUser m_user;
        private Boolean m_IsUserLoggedIn;

        public BaseUserDependentModule(SelnoTix.UIInfrastructure.Interfaces.IModuleSpecification specification) : base(specification)
        {
        }

        /// <summary>
        /// The user and its CurrentAccount must be non-null here; the other constructor leaves Key
        /// null.
        /// </summary>
        public BaseUserDependentModule(SelnoTix.UIInfrastructure.Interfaces.IModuleSpecification specification, IUser user) : base(specification)
        {
            m_user = user;
            this.Key = user.CurrentAccount.Name;
        }

        public IUser AssociatedUser
        {
            get { return m_user; }
            set { m_user = value; }
        }

        public Boolean IsUserLoggedIn
        {
            get { return m_IsUserLoggedIn; }
            // Subscribers are notified on every assignment, even when the value stays the same.
            set 
            { 
                m_IsUserLoggedIn = value;
                OnUserLoggedInStatusChanged();
            }
        }

        private void OnUserLoggedInStatusChanged()
        {
            if (UserLoggedInStatusChanged != null)
            {
                // Subscribers receive null for both the sender and the event args.
                UserLoggedInStatusChanged(null, null);
            }
        }

        public string Key
        {
            get;
            protected set;
        }
    }
}
