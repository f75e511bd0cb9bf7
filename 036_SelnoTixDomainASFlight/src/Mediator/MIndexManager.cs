/*
 * Finds the index entry that applies to a flight specification. Index data is read through a CSV
 * adapter whose directory is resolved from the user's current account when the manager is built.
 * Each GetIndex call builds a matcher over the adapter's indexes and returns the first match, or
 * null.
 */
using SelnoTix.Domain.ASFlight.Entity.Index;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.Index;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Loads data through its own adapter, so the base class's repository hooks below throw
    /// NotSupportedException.
    /// </summary>
    public class MIndexManager : MBaseUserManager<string, EIndex>, IMIndexManager
    {
        readonly IMIndexAdapter adapter;
        /// <summary>
        /// Reassigned on each GetIndex call, holding only the latest matcher.
        /// </summary>
        EIndexMatcher stdMatcher;

        public MIndexManager(IUser user):base(user)
        {
            adapter = getAdapter();
        }

        public static MIndexManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MIndexManager(owner.User);
        }

        public static MIndexManager CreateManagerInstance(IUser user)
        {
            return new MIndexManager(user);
        }


        /// <summary>
        /// A specification of another type reaches the matcher as null. Exceptions from the adapter
        /// or matcher propagate to the caller.
        /// </summary>
        public IEIndex GetIndex(IEFlightSpecification flightSpec)
        {
            try
            {
                stdMatcher = new EIndexMatcher(adapter.GetIndexes());
                List<EIndex> indexes = stdMatcher.GetIndexes(flightSpec as EFlightSpecification).ToList();

                if (indexes.Any())
                {
                    return indexes.FirstOrDefault();
                }
            }catch(Exception)
            {
                throw;
            }
            return null;
        }

        IMIndexAdapter getAdapter()
        {
            MLocator xmlLocator = new MMelLocator();
            // Resolves the account's default index location to a directory address, and the cast
            // requires that address type.
            MDirectoryAddress directoryAddress = (MDirectoryAddress)xmlLocator.ResolveLocation(MIndexDefaultLocation.Create(User.CurrentAccount));
            return new MIndexCSVAdapter(directoryAddress.Path, User);
        }

        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }

        protected override MGenericCompositeRepository<string, EIndex> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<string, EIndex> instantiateRepository(IMGenericAdapter<string, EIndex> adapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<string, EIndex> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }
    }
}
