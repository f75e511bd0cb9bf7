/*
 * Attaches one fuel statistic matching a flight specification to that specification. Statistics
 * are read through a CSV adapter whose directory is resolved from the user's current account when
 * the manager is built. Each Recalculate builds a matcher over the adapter's statistics and stores
 * the first match. If there is no match, it stores an empty EFuelStatistic.
 */
using SelnoTix.Domain.ASFlight.Entity.FuelStatistics;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASLocation.Locator.Assets_Locators;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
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
    /// Uses its own adapter rather than the base class's repository path, so the repository hooks
    /// below throw NotSupportedException.
    /// </summary>
    public class MFuelStatisticsManager : MBaseUserManager<string, EFuelStatistic>, IMFuelStatisticsManager
    {
        readonly IMFuelStatisticsAdapter adapter;

        public MFuelStatisticsManager(IUser user) : base(user)
        {
            adapter = GetAdapter();
        }

        public static MFuelStatisticsManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MFuelStatisticsManager(owner.User);
        }

        /// <summary>
        /// Builds a manager directly from a user, for callers that hold no managers repository.
        /// </summary>
        public static MFuelStatisticsManager CreateManagerInstance(IUser user)
        {
            return new MFuelStatisticsManager(user);
        }

        #region Public methods
        /// <summary>
        /// Returns an empty list for a null specification. Otherwise a new matcher is built from
        /// the adapter's current statistics on every call.
        /// </summary>
        IEnumerable<IEFuelStatistic> GetFuelStatistics(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null)
                return new List<IEFuelStatistic>();

            EFuelStatisticMatcher objectMatcher = new EFuelStatisticMatcher(adapter.GetFuelStatistics());

            return objectMatcher.GetFuelStatistics(flightSpec as EFlightSpecification);
        }
        #endregion

        /// <summary>
        /// Does nothing when the argument is not an EFlightSpecification. Otherwise the
        /// specification always ends up with a non-null FuelStatistic.
        /// </summary>
        public void Recalculate(IEFlightSpecification flightSpecification)
        {
            EFlightSpecification eFlightSpecification = flightSpecification as EFlightSpecification;
            if (eFlightSpecification == null)
                return;

            IEnumerable<IEFuelStatistic> fuelStatistics = GetFuelStatistics(eFlightSpecification);
            if (fuelStatistics == null || !fuelStatistics.Any())
            {
                // A blank statistic is stored instead of null, so a value from an earlier flight
                // match does not linger.
                eFlightSpecification.FuelStatistic = new EFuelStatistic();
            }
            else
            {
                eFlightSpecification.FuelStatistic = fuelStatistics.First();
            }
        }

        protected override MGenericCompositeRepository<string, EFuelStatistic> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<string, EFuelStatistic> instantiateRepository(IMGenericAdapter<string, EFuelStatistic> adapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<string, EFuelStatistic> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }

        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }

        #region Private methods

        IMFuelStatisticsAdapter GetAdapter()
        {
            MLocator xmlLocator = new MFuelStatisticsLocator();
            // The locator maps the account's default statistics location to a directory address,
            // and the cast requires that address type.
            MDirectoryAddress directoryAddress = (MDirectoryAddress)xmlLocator.ResolveLocation(MFuelStatisticsDefaultLocation.Create(User.CurrentAccount));
            return new MFuelStatisticsCsvAdapter(directoryAddress.Path, User);
        }

        #endregion
    }
}
