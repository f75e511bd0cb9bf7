/*
 * Crew-specific manager on MBaseUserManager that plugs in the crew locator, the crew adapter
 * factory and the crew repository types. MCrewLocator resolves a location to an address,
 * MCrewAdapterFactory turns that into an adapter, and repositories wrap such adapters singly or in
 * a composite.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.Crew.Mediator;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System.Security.Principal;

namespace SelnoTix.Domain.Crew
{
    public class MCrewManager : MBaseUserManager<string, ICrewMember>, ICrewManager
    {
        internal MCrewManager(IManagersRepository owner, IUser user)
            : base(user)
        {
            // Registers itself with the owning repository while still being constructed, so each
            // new instance is registered before CreateManagerInstance returns.
            owner.RegisterManager(this);
        }
        
        public static ICrewManager CreateManagerInstance(
            IUserSpecificManagersRepository owner)
        {
            // The user is taken from the owner itself.
            return new MCrewManager(owner, owner.User);
        }

        // PUBLIC INTERFACE --- ICrewManager

        /// <summary>
        /// Fetches a ICrewRepository instance.
        /// </summary>
        /// <returns></returns>
        public new IMCrewRepository GetRepository(ILocation location)
        {
            // Hides the base method with new and asks for the repository without permissions; both
            // crew repository types built below implement IMCrewRepository, which the cast needs.
            return (IMCrewRepository)this.GetGenericRepository(
                location, withPermissions: false);
        }

        public IMGenericAdapter<string, ICrewMember> GetAdapter(ILocation location)
        {
            IAddress address = this.GetLocator().ResolveLocation(location);
            return this.getAdapterFacotry().GetAdapter(address);
        }

        protected override MGenericCompositeRepository<string, ICrewMember> GetCompositeRepoType()
        {
            return new MCompositeCrewRepository();
        }

        protected override MGenericRepository<string, ICrewMember>
            instantiateRepository(
            IMGenericAdapter<string, ICrewMember> adapter)
        {
            // The cast relies on the adapter coming from MCrewAdapterFactory, whose
            // MCrewCSVAdapter implements IMCrewAdapter.
            return new MCrewRepository((IMCrewAdapter)adapter);
        }

        protected override IMAdapterFactory<string, ICrewMember> 
            getAdapterFacotry()
        {
            return MCrewAdapterFactory.Instance;
        }

        protected override IMLocator GetLocator()
        {
            return MCrewLocator.Instance;
        }
    }
}
