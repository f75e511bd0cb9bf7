/*
 * Per-user manager that hands out aircraft repositories by plugging aircraft-specific parts into
 * the MBaseUserManager base: the adapter factory, the locator, and the single and composite
 * repository types. The constructor registers the manager with the owning repository of
 * user-specific managers, and CreateManagerInstance takes the user from that owner. The overloads
 * without a location target the shared corporate location of the user's current account, while
 * another overload accepts any location.
 */
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASMediator;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    public class MAircraftManager : MBaseUserManager<string, IEAircraft>, IMAircraftManager
    {
        #region Externals

        internal MAircraftManager(IUserSpecificManagersRepository owner, IUser user):
            base(user)
        {
            owner.RegisterManager(this);
        }

        public static IMAircraftManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MAircraftManager(owner, owner.User);
        }
        #endregion

        /// <summary>
        /// Because of the as cast, this returns null rather than throwing when the base hands back
        /// a repository that does not implement IMAircraftRepository.
        /// </summary>
        public IMAircraftRepository GetAircraftRepository()
        {
            return GetGenericRepository(new MSharedCorporateLocation(User.CurrentAccount)) as IMAircraftRepository;
        }

        public IMAircraftRepository GetAircraftRepository(bool reload)
        {
            return GetGenericRepository(new MSharedCorporateLocation(User.CurrentAccount), reload) as IMAircraftRepository;
        }

        public IMAircraftRepository GetAircraftRepository(ILocation location)
        {
            return GetGenericRepository(location) as IMAircraftRepository;
        }

        protected override IMGenericAdapter<string, IEAircraft> getAdapter(IAddress address)
        {
            // The adapter is also cast with as, so one that is not an IMAircraftFoundationAdapter
            // comes back as null instead of raising an exception.
            return getAdapterFacotry().GetAdapter(address) as IMAircraftFoundationAdapter;
        }

        public override void Clean()
        {
            base.Clean();
        }

        protected override MGenericCompositeRepository<string, IEAircraft> GetCompositeRepoType()
        {
            return new MCompositeAircraftRepository();
        }

        protected override IMLocator GetLocator()
        {
            return AircraftLocator.Instance;
        }

        protected override MGenericRepository<string, IEAircraft> instantiateRepository(IMGenericAdapter<string, IEAircraft> adapter)
        {
            return new MAircraftRepository(adapter);
        }

        protected override IMAdapterFactory<string, IEAircraft> getAdapterFacotry()
        {
            return MACAdapterFactory.Instance;
        }
    }

    
}
