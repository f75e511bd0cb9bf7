/*
 * Supplies each user with a repository of standard fuel policy specifications. The manager
 * overrides the base class hooks: the repository type, the adapter factory and the default data
 * locator. Its adapter factory accepts only directory addresses and reads the specifications
 * through a CSV adapter bound to the user. GetRepository casts the base class's generic repository
 * back to the fuel policy interface.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces;
using ASInterfaces.UserInterfaces;
using ASInterfaces.ManagerInterfaces;


namespace SelnoTix.Domain.ASFlight.Mediator.Managers
{
    public class MStandardFuelpolicyManager : MBaseUserManager<String, IEFuelPolicySpecification>, IIMStandardFuelPolciyManager
    {
        private IUser m_user;

        internal MStandardFuelpolicyManager(IUserSpecificManagersRepository owner, IUser user)
            : base(user)
        {
            m_user = user;
        }

        /// <summary>
        /// The new manager is bound to the owner's User.
        /// </summary>
        public static MStandardFuelpolicyManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MStandardFuelpolicyManager(owner, owner.User);
        }

        protected override MGenericRepository<string, IEFuelPolicySpecification> instantiateRepository(IMGenericAdapter<string, IEFuelPolicySpecification> adapter)
        {
            return new MStandardFuelPolicyRepository(adapter);
        }

        protected override IMAdapterFactory<string, IEFuelPolicySpecification> getAdapterFacotry()
        {
            return new MStandardFuelPolicyAdapterFacotry(m_user);
        }

        protected override IMLocator GetLocator()
        {
            return new MDefaultDataLocator();
        }

        #region IIMStandardFuelPolciyManager
        public IMStandardFuelPolicyRepository GetRepository(ILocation location)
        {
            // The cast works when the repository came from instantiateRepository, which always
            // creates an MStandardFuelPolicyRepository; any other type throws
            // InvalidCastException.
            return (IMStandardFuelPolicyRepository)base.GetGenericRepository(location, false);
        }
        #endregion
    }

    public class MStandardFuelPolicyRepository : MGenericRepository<string, IEFuelPolicySpecification>, IMStandardFuelPolicyRepository
    {
        public MStandardFuelPolicyRepository(IMGenericAdapter<string, IEFuelPolicySpecification> adapter)
            : base(adapter)
        {
        }

        #region IIMStandardFuelPolicyRepository
        public IEnumerable<IEFuelPolicySpecification> GetFuelPolicySpecifications()
        {
            // Returns every specification the adapter supplies.
            return base.GetAllData();
        }

        /// <summary>
        /// The `new` keyword hides the base enumerator, so this non-generic one is used only when
        /// the call is made through this type.
        /// </summary>
        public new System.Collections.IEnumerator GetEnumerator()
        {
            return base.GetAllData().GetEnumerator();
        }
        #endregion
    }

    public class MStandardFuelPolicyAdapterFacotry : IMAdapterFactory<string, IEFuelPolicySpecification>
    {
        IUser m_user;
        public MStandardFuelPolicyAdapterFacotry(IUser user)
        {
            m_user = user;
        }
        public IMGenericAdapter<string, IEFuelPolicySpecification> GetAdapter(IAddress address)
        {
            // Only MDirectoryAddress is supported; its Path becomes the folder the CSV adapter
            // reads for this user.
            if (address is MDirectoryAddress)
            {
                return new MCSVFuelPolicySpecificationAdapter(((MDirectoryAddress)address).Path, m_user);
            }
            else
            {
                // Any other address type, including null, ends here with an exception.
                throw new InvalidOperationException("Address type not supported");
            }
        }
    }
}
