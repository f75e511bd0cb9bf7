/*
 * Supplies the standard via/not-via entries that apply to a flight specification. Entries are read
 * through a CSV adapter whose directory comes from the account's default location, then filtered
 * by an EViaNotViaMatcher against the specification. The instance method reuses the adapter built
 * at construction but creates a fresh matcher on every call. The static variant builds both the
 * adapter and the matcher per call from the specification's own user.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.FlightViaNotVia;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.ViaNotVia;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using LumenWorks.Framework.IO.Csv;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MStandardViaNotViaManager : MBaseUserManager<string, EViaNotVia>, IMStandardViaNotViaManager
    {
        private readonly IMViaNotViaAdapter m_Adapter;
        /// <summary>
        /// Holds only the matcher from the latest GetStandardViaNotVia call, and is null before the
        /// first call.
        /// </summary>
        private EViaNotViaMatcher m_Matcher;

        internal MStandardViaNotViaManager(IUserSpecificManagersRepository owner, IUser user) : base(user)
        {
            m_Adapter = getAdapter();
        }

        public static IMStandardViaNotViaManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MStandardViaNotViaManager(owner, owner.User);
        }

        public static IMStandardViaNotViaManager CreateManagerInstance(IUserSpecificManagersRepository owner, IUser user)
        {
            return new MStandardViaNotViaManager(owner, user);
        }
        
        public IEnumerable<IEViaNotVia> GetStandardViaNotVia(IEFlightSpecification flightSpec)
        {
            m_Matcher = new EViaNotViaMatcher(m_Adapter.GetStandardViaNotVia());
            // A specification that is not an EFlightSpecification reaches the matcher as null.
            return m_Matcher.GetStandardViaNotVia(flightSpec as FlightSpecification.EFlightSpecification);
        }

        public static IEnumerable<IEViaNotVia> StaticGetStandardViaNotVia(IEFlightSpecification flightSpec)
        {
            // Reads the account from flightSpec.User rather than from a manager's user, so
            // flightSpec must be non-null and carry a user with a current account.
            MViaNotViaCSVAdapter adapter = new MViaNotViaCSVAdapter(((MDirectoryAddress) ((MLocator) MViaNotViaLocator.Instance).ResolveLocation(MViaNotViaDefaultLocation.Create(flightSpec.User.CurrentAccount))).Path, flightSpec.User);
            EViaNotViaMatcher matcher = new EViaNotViaMatcher(adapter.GetStandardViaNotVia());
            return matcher.GetStandardViaNotVia(flightSpec as FlightSpecification.EFlightSpecification);
        }

        private IMViaNotViaAdapter getAdapter()
        {
            return new MViaNotViaCSVAdapter(((MDirectoryAddress) ((MLocator) MViaNotViaLocator.Instance).ResolveLocation(MViaNotViaDefaultLocation.Create(User.CurrentAccount))).Path, User);
        }
    }
}
