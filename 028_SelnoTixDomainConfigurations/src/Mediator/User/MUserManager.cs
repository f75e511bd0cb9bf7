/*
 * Defines the user manager on top of MBaseManager, using string keys and EUser entities. Each new
 * instance registers itself with the repository passed to it. CreateManagerInstance is the entry
 * point: every call builds and registers a new instance and returns it as IUserManager.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.Configurations.Adapters.User;
using SelnoTix.Domain.Users;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.ManagerInterfaces;
using System;

namespace SelnoTix.Domain.Configurations.Mediator.User
{
    public class MUserManager : MBaseManager<string, EUser>, IUserManager
    {
        #region Constructor
        /// <summary>Do not use directly. Use CreateManagerInstance</summary>
        internal MUserManager(IManagersRepository owner) : base()
        {
            //in constructor register this manager to repository
            owner.RegisterManager(this);
        }
        #endregion

        #region Type instance creator
        /// <summary>
        /// The base constructor runs before the registration, so the repository receives an object
        /// whose base part is already initialised. Calling this twice registers two separate
        /// managers.
        /// </summary>
        public static IUserManager CreateManagerInstance(IManagersRepository owner)
        {
            return new MUserManager(owner);
        }
        #endregion

        protected override MGenericCompositeRepository<string, EUser> GetCompositeRepoType()
        {
            throw new NotImplementedException();
        }

        protected override MGenericRepository<string, EUser> instantiateRepository(IMGenericAdapter<string, EUser> adapter)
        {
            throw new NotImplementedException();
        }

        protected override IMAdapterFactory<string, EUser> getAdapterFacotry()
        {
            throw new NotImplementedException();
        }

        protected override IMLocator GetLocator()
        {
            throw new NotImplementedException();
        }

        #region IManager Members...
        public Type EntityType
        {
            get
            {
                throw new NotImplementedException();
            }
        }
        #endregion

    }
}
