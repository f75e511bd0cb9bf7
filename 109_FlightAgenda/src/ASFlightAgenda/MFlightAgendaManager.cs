/*
 * A user-specific manager that resolves the account's asset folder through the flight agenda
 * locator and opens two stores there. The first is the agenda repository, built by the base class
 * from the XML adapter and repository type this class supplies. The second is the RPL repository
 * over the folder's RPL file. Construction registers the manager with the owning repository.
 */
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;

namespace ASFlightAgenda.Mediator
{
    /// <summary>
    /// The user's flight agenda and RPL stores, both kept in the Assets folder of the user's account
    /// (the flight agenda locator's shared corporate location).
    /// </summary>
    public class MFlightAgendaManager : MBaseUserManager<string, IEFlightAgenda>, IMFlightAgendaManager
    {
        internal MFlightAgendaManager(IUserSpecificManagersRepository owner, IUser user)
            : base(user)
        {
            // The manager registers itself in the constructor, so every instance, including those
            // from CreateManagerInstance, is known to the owner as soon as it is built.
            owner.RegisterManager(this);
        }

        public static IMFlightAgendaManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MFlightAgendaManager(owner, owner.User);
        }

        public IMFlightAgendaRepository GetFlightAgendaRepository()
        {
            // The as cast yields null if the base hands back a repository without
            // IMFlightAgendaRepository. instantiateRepository below returns
            // MFlightAgendaRepository, which implements it.
            return GetGenericRepository(MFlightAgendaLocation.createDefaultAircraftLocation(User.CurrentAccount)) as IMFlightAgendaRepository;
        }

        public IMRPLRepository GetRPLRepository()
        {
            // A new RPL adapter and repository are built on every call over the same folder that
            // the agenda XML uses.
            return new MRPLRepository(new MRPLFileAdapter(AssetsPath(MFlightAgendaLocation.createDefaultAircraftLocation(User.CurrentAccount))));
        }

        private string AssetsPath(ILocation location)
        {
            // The cast assumes the locator resolves the location to a directory address; any other
            // address type throws InvalidCastException.
            return ((MDirectoryAddress)GetLocator().ResolveLocation(location)).Path;
        }

        protected override IMLocator GetLocator()
        {
            return MFlightAgendaLocator.Instance;
        }

        protected override IMGenericAdapter<string, IEFlightAgenda> getAdapter(IAddress address)
        {
            // The same directory-address assumption applies here: the adapter reads and writes
            // FlightAgenda.xml inside that folder's path.
            return new MFlightAgendaXmlAdapter(((MDirectoryAddress)address).Path);
        }

        protected override MGenericRepository<string, IEFlightAgenda> instantiateRepository(IMGenericAdapter<string, IEFlightAgenda> adapter)
        {
            return new MFlightAgendaRepository(adapter);
        }
    }
}
