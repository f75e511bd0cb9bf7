/*
 * Fills a flight specification's runway fields from preferred-runway selections fetched through a
 * web service adapter, and registers SID and STAR exclusions for the flight's airports.
 * GetPreferredRunways and GetNoUseSidStars each fetch their own data through the adapter. Each
 * then walks the same five airport slots in a fixed order: departure, destination, first
 * alternate, second alternate and takeoff alternate. Preferred runway identifiers are resolved
 * against a navigation repository chosen by the flight's departure time. Recalculate runs both
 * passes in turn while the specification's runway-update block flag is set, and waits for them to
 * finish.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using SelnoTix.Domain.ASFlight.Entity.RunwaySelection;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RunwaySelection;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Derives from the generic user manager base but does not use its repository path: all data
    /// comes through m_Adapter, and the four base hooks at the end throw NotSupportedException.
    /// </summary>
    public class MRunwaySelectionManager : MBaseUserManager<String, ERunwaySelection>, IMRunwaySelectionManager
    {
        #region Logger

        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MRunwaySelectionManager));

        #endregion

        #region Fields

        /// <summary>
        /// Built once in the constructor and shared by GetRunwaySelections and GetAllRunways; it is
        /// bound to the user the manager was created with and cannot be replaced afterwards.
        /// </summary>
        private readonly IMRunwaySelectionAdapter m_Adapter;

        #endregion

        #region Constructor

        public MRunwaySelectionManager(IUser user) : base(user)
        {
            // The base constructor runs before this body, so User is already set when GetAdapter
            // builds the adapter from it.
            m_Adapter = GetAdapter();
        }
        #endregion

        #region Public Static Methods

        /// <summary>
        /// Uses only the owner's User, so it yields the same kind of manager as the IUser overload;
        /// each call creates a new manager with its own adapter.
        /// </summary>
        public static IMRunwaySelectionManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MRunwaySelectionManager(owner.User);
        }

        public static IMRunwaySelectionManager CreateManagerInstance(IUser user)
        {
            return new MRunwaySelectionManager(user);
        }

        #endregion

        #region Private Methods

        private IMRunwaySelectionAdapter GetAdapter()
        {
            // Each call creates a new web service adapter for the current User; the constructor is
            // the only caller here.
            return new MRunwaySelectionWebServiceAdapter(User);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns false only when no selections come back, which also happens when the argument is
        /// not an EFlightSpecification, because GetRunwaySelections then gets null and returns an
        /// empty list. Otherwise it returns true even if no slot changed. A slot is written only
        /// when overWritePrevSelectedRunways is true or the slot is empty, and only when a
        /// selection of the matching type for that airport carries a preferred runway.
        /// </summary>
        public bool GetPreferredRunways(IEFlightSpecification flightSpecification, bool overWritePrevSelectedRunways = false)
        {
            var flightSpec = flightSpecification as EFlightSpecification;

            // ToList reads the adapter result once into a list, so matched entries can be removed
            // as slots are filled.
            var selections = GetRunwaySelections(flightSpec).ToList();
            if (!selections.Any())
            {
                return false;
            }

            // The repository is chosen once, by departure time, and serves all five slots.
            var navigationRepo = GetNavRepository(flightSpec);

            if (flightSpec.DepartureAirport != null)
            {
                var depAirportIcaoCode = flightSpec.DepartureAirport.Identifier;
                var departureRunwaySelection = selections.FirstOrDefault(r => r != null
                                                                              && r.Airport != null
                                                                              && r.Airport.Identifier == depAirportIcaoCode
                                                                              && r.RunwaySelectionType == RunwaySelectionTypes.Departure);
                var depHasPrevSelectedRunway = flightSpec.DepartureRunway != null;
                // Example: with overwrite false and DepartureRunway already set, this block is
                // skipped and the existing runway stays; with overwrite true, it is replaced.
                if (overWritePrevSelectedRunways || !depHasPrevSelectedRunway)
                {
                    if (departureRunwaySelection != null && departureRunwaySelection.PreferredRunway != null)
                    {
                        // The consumed selection is dropped from the list, so later searches no
                        // longer see it.
                        selections.Remove(departureRunwaySelection);
                        // Takes the first repository runway at the same airport that IsMatch
                        // accepts. If none matches, FirstOrDefault yields null and the slot is set
                        // to null, which clears any runway that was there before.
                        flightSpec.DepartureRunway = navigationRepo.Runways.FirstOrDefault(r => r.Airport.Identifier == depAirportIcaoCode 
                                                                                                && IsMatch(r, departureRunwaySelection.PreferredRunway));
                    }
                }
            }

            if (flightSpec.DestinationAirport != null)
            {
                var arrAirportIcaoCode = flightSpec.DestinationAirport.Identifier;
                // Same steps as the departure slot, using the Destination selection type and the
                // DestinationRunway field.
                var destinationRunwaySelection = selections.FirstOrDefault(r => r != null
                                                                                && r.Airport != null
                                                                                && r.Airport.Identifier == arrAirportIcaoCode
                                                                                && r.RunwaySelectionType == RunwaySelectionTypes.Destination);
                var arrHasPrevSelectedRunway = flightSpec.DestinationRunway != null;
                if (overWritePrevSelectedRunways || !arrHasPrevSelectedRunway)
                {
                    if (destinationRunwaySelection != null && destinationRunwaySelection.PreferredRunway != null)
                    {
                        selections.Remove(destinationRunwaySelection);
                        flightSpec.DestinationRunway = navigationRepo.Runways.FirstOrDefault(r => r.Airport.Identifier == arrAirportIcaoCode
                                                                                          && IsMatch(r, destinationRunwaySelection.PreferredRunway));
                    }
                }
            }

            if (flightSpec.ALT1 != null)
            {
                var alt1AirportIcaoCode = flightSpec.ALT1.Identifier;
                // Same steps again, for the first alternate with the Alternate1 type and the
                // ALT1Runway field.
                var alt1RunwaySelection = selections.FirstOrDefault(r => r != null 
                                                                     && r.Airport != null
                                                                     && r.Airport.Identifier == alt1AirportIcaoCode 
                                                                     && r.RunwaySelectionType == RunwaySelectionTypes.Alternate1);
                var alt1HasPrevSelectedRunway = flightSpec.ALT1Runway != null;
                if (overWritePrevSelectedRunways || !alt1HasPrevSelectedRunway)
                {
                    if (alt1RunwaySelection != null && alt1RunwaySelection.PreferredRunway != null)
                    {
                        selections.Remove(alt1RunwaySelection);
                        flightSpec.ALT1Runway = navigationRepo.Runways.FirstOrDefault(r => r.Airport.Identifier == alt1AirportIcaoCode
                                                                                      && IsMatch(r, alt1RunwaySelection.PreferredRunway));
                    }
                }
            }

            if (flightSpec.ALT2 != null)
            {
                var alt2AirportIcaoCode = flightSpec.ALT2.Identifier;
                // Same steps for the second alternate, with the Alternate2 type and the ALT2Runway
                // field.
                var alt2RunwaySelection = selections.FirstOrDefault(r => r != null 
                                                                 && r.Airport != null
                                                                 && r.Airport.Identifier == alt2AirportIcaoCode 
                                                                 && r.RunwaySelectionType == RunwaySelectionTypes.Alternate2);
                var alt2HasPrevSelectedRunway = flightSpec.ALT2Runway != null;
                if (overWritePrevSelectedRunways || !alt2HasPrevSelectedRunway)
                {
                    if (alt2RunwaySelection != null && alt2RunwaySelection.PreferredRunway != null)
                    {
                        selections.Remove(alt2RunwaySelection);
                        flightSpec.ALT2Runway = navigationRepo.Runways.FirstOrDefault(r => r.Airport.Identifier == alt2AirportIcaoCode
                                                                                      && IsMatch(r, alt2RunwaySelection.PreferredRunway));
                    }
                }
            }

            if (flightSpec.DALT != null)
            {
                var daltAirportIcaoCode = flightSpec.DALT.Identifier;
                // The DALT slot matches selections of type TakeOffAlternate and writes DALTRunway.
                var daltRunwaySelection = selections.FirstOrDefault(r => r != null 
                                                   && r.Airport != null
                                                    && r.Airport.Identifier == daltAirportIcaoCode 
                                                    && r.RunwaySelectionType == RunwaySelectionTypes.TakeOffAlternate);
                var daltHasPrevSelectedRunway = flightSpec.DALTRunway != null;
                if (overWritePrevSelectedRunways || !daltHasPrevSelectedRunway)
                {
                    if (daltRunwaySelection != null && daltRunwaySelection.PreferredRunway != null)
                    {
                        selections.Remove(daltRunwaySelection);
                        flightSpec.DALTRunway = navigationRepo.Runways.FirstOrDefault(r => r.Airport.Identifier == daltAirportIcaoCode
                                                                                      && IsMatch(r, daltRunwaySelection.PreferredRunway));
                    }
                }
            }

            // Reached whenever the selection list was non-empty, whether or not any runway was
            // assigned.
            return true;
        }

        /// <summary>
        /// Returns false when the adapter yields no runway collections, also when the argument is
        /// not an EFlightSpecification; otherwise it returns true. For each airport present, it
        /// takes the first collection of the matching collection type and passes its exclusion list
        /// to MSIDSTARAvailabilityManager, keyed by the flight's user and the airport identifier.
        /// </summary>
        public bool GetNoUseSidStars(IEFlightSpecification flightSpecification)
        {
            var flightSpec = flightSpecification as EFlightSpecification;

            var runways = GetAllRunways(flightSpec).ToList();
            if (!runways.Any())
            {
                return false;
            }

            if (flightSpec.DepartureAirport != null)
            {
                var depAirportIcaoCode = flightSpec.DepartureAirport.Identifier;
                var departureRunways = runways.FirstOrDefault(r => r != null
                                                               && r.Airport != null
                                                               && r.Airport.Identifier == depAirportIcaoCode
                                                               && r.RunwayCollectionType == RunwayCollectionTypes.Departure);

                // Only the departure airport contributes SIDs; every later slot contributes STARs.
                if (departureRunways !=  null && departureRunways.NoUseSids != null)
                {
                    MSIDSTARAvailabilityManager.AddNoUseSids(flightSpec.User, depAirportIcaoCode, departureRunways.NoUseSids);
                }
            }

            if (flightSpec.DestinationAirport != null)
            {
                var arrAirportIcaoCode = flightSpec.DestinationAirport.Identifier;
                var arrivalRunways = runways.FirstOrDefault(r => r != null
                                                                  && r.Airport != null
                                                                  && r.Airport.Identifier == arrAirportIcaoCode
                                                                  && r.RunwayCollectionType == RunwayCollectionTypes.Destination);

                if (arrivalRunways !=  null && arrivalRunways.NoUseStars != null)
                {
                    MSIDSTARAvailabilityManager.AddNoUseStars(flightSpec.User, arrAirportIcaoCode, arrivalRunways.NoUseStars);
                }
            }

            if (flightSpec.ALT1 != null)
            {
                var alt1AirportIcaoCode = flightSpec.ALT1.Identifier;
                var alt1Runways = runways.FirstOrDefault(r => r != null
                                                                   && r.Airport != null
                                                                   && r.Airport.Identifier == alt1AirportIcaoCode
                                                                   && r.RunwayCollectionType == RunwayCollectionTypes.Alternate1);

                if (alt1Runways !=  null && alt1Runways.NoUseStars != null)
                {
                    MSIDSTARAvailabilityManager.AddNoUseStars(flightSpec.User, alt1AirportIcaoCode, alt1Runways.NoUseStars);
                }
            }

            if (flightSpec.ALT2 != null)
            {
                var alt2AirportIcaoCode = flightSpec.ALT2.Identifier;
                var alt2Runways = runways.FirstOrDefault(r => r != null
                                                              && r.Airport != null
                                                              && r.Airport.Identifier == alt2AirportIcaoCode
                                                              && r.RunwayCollectionType == RunwayCollectionTypes.Alternate2);

                if (alt2Runways !=  null && alt2Runways.NoUseStars != null)
                {
                    MSIDSTARAvailabilityManager.AddNoUseStars(flightSpec.User, alt2AirportIcaoCode, alt2Runways.NoUseStars);
                }
            }

            if (flightSpec.DALT != null)
            {
                var daltAirportIcaoCode = flightSpec.DALT.Identifier;
                var daltRunways = runways.FirstOrDefault(r => r != null
                                                               && r.Airport != null
                                                               && r.Airport.Identifier == daltAirportIcaoCode
                                                               && r.RunwayCollectionType == RunwayCollectionTypes.TakeOffAlternate);

                // The takeoff alternate, like the other alternates, registers NoUseStars rather
                // than SIDs.
                if (daltRunways !=  null && daltRunways.NoUseStars != null)
                {
                    MSIDSTARAvailabilityManager.AddNoUseStars(flightSpec.User, daltAirportIcaoCode, daltRunways.NoUseStars);
                }
            }

            return true;
        }

        /// <summary>
        /// Does nothing unless the argument is an EFlightSpecification with both a user and an
        /// aircraft. The work runs on a pool thread, but Wait blocks the caller until both passes
        /// end, and an exception from either one surfaces from Wait wrapped in an
        /// AggregateException. GetPreferredRunways is called with overwrite left false, so only
        /// empty runway slots get filled.
        /// </summary>
        public void Recalculate(IEFlightSpecification flightSpecification)
        {
            var flightSpec = flightSpecification as EFlightSpecification;
            if (flightSpec == null || flightSpec.User == null || flightSpec.Aircraft == null)
            {
                return;
            }

            Task.Run(() =>
            {
                // The flag is set before any runway is written, so other runway updates stay
                // blocked for the whole pass. It is reset even if either call throws.
                flightSpec.ShouldRunwayUpdatesBeBlocked = true;
                try
                {
                    GetPreferredRunways(flightSpec);
                    GetNoUseSidStars(flightSpec);
                }
                finally
                {
                    flightSpec.ShouldRunwayUpdatesBeBlocked = false;
                }
            }).Wait();
        }

        #endregion

        #region Private Helper Methods

        /// <summary>
        /// True when the identifiers are equal, or equal once every "RW" substring is removed from
        /// both. For example, "RW09" matches "09", while "09" and "27" never match; a null argument
        /// gives false.
        /// </summary>
        private bool IsMatch(ERunway runway, IRunway preferredRunway)
        {
            if (runway == null || preferredRunway == null)
            {
                return false;
            }

            return runway.Identifier == preferredRunway.Identifier
                   || runway.Identifier.Replace("RW", "") == preferredRunway.Identifier.Replace("RW", "");
        }

        private NavigationRepository GetNavRepository(IEFlightSpecification flightSpecification)
        {
            // When the flight has no departure time (DateTime.MinValue), the current UTC time
            // selects the navigation data instead.
            var dateTime = DateTime.UtcNow;
            if (flightSpecification != null && flightSpecification.DepartureTime > DateTime.MinValue)
            {
                dateTime = flightSpecification.DepartureTime;
            }
            return NavigationDataManagerAccessor.Instance(dateTime, false).Repository;
        }

        /// <summary>
        /// Returns an empty list, without calling the adapter, for a null spec or a spec with no
        /// user. Otherwise it logs the request and each selection, then logs every airport slot
        /// that has no selection of its type, and returns the adapter's result unchanged. The
        /// logging checks and the caller each enumerate that result again.
        /// </summary>
        public IEnumerable<IERunwaySelection> GetRunwaySelections(IEFlightSpecification flightSpec)
        {
            IEnumerable<IERunwaySelection> runwaySelections = new List<IERunwaySelection>();
            if (flightSpec == null || flightSpec.User == null)
            {
                return runwaySelections;
            }

            MRunwaySelectionLogManager.Instance.Debug(GetDebugStringForFlightSpec(flightSpec));

            runwaySelections = m_Adapter.GetRunwaySelections(flightSpec);
            if (runwaySelections != null)
            {
                foreach (var selection in runwaySelections)
                {
                    MRunwaySelectionLogManager.Instance.Debug(GetDebugStringForRunwaySelection(selection));
                }

                if (flightSpec.DepartureAirport != null)
                {
                    // All is also true for an empty result, so an empty adapter answer logs a miss
                    // for every airport present; null entries count as non-matching.
                    if (runwaySelections.All(s => s == null || s.RunwaySelectionType != RunwaySelectionTypes.Departure))
                    {
                        MRunwaySelectionLogManager.Instance.Debug("No runway selection found for departure airport"); 
                    }
                }

                if (flightSpec.DestinationAirport != null)
                {
                    if (runwaySelections.All(s => s == null || s.RunwaySelectionType != RunwaySelectionTypes.Destination))
                    {
                        MRunwaySelectionLogManager.Instance.Debug("No runway selection found for destination airport");
                    }
                }

                if (flightSpec.ALT1 != null)
                {
                    if (runwaySelections.All(s => s == null || s.RunwaySelectionType != RunwaySelectionTypes.Alternate1))
                    {
                        MRunwaySelectionLogManager.Instance.Debug("No runway selection found for alternate1 airport");
                    }
                }

                if (flightSpec.ALT2 != null)
                {
                    if (runwaySelections.All(s => s == null || s.RunwaySelectionType != RunwaySelectionTypes.Alternate2))
                    {
                        MRunwaySelectionLogManager.Instance.Debug("No runway selection found for alternate2 airport");
                    }
                }

                if (flightSpec.DALT != null)
                {
                    if (runwaySelections.All(s => s == null || s.RunwaySelectionType != RunwaySelectionTypes.TakeOffAlternate))
                    {
                        MRunwaySelectionLogManager.Instance.Debug("No runway selection found for takeoff alternate airport");
                    }
                }
            }

            return runwaySelections;
        }

        /// <summary>
        /// Same guard as GetRunwaySelections, but with no logging; the adapter's collections are
        /// passed through as they are.
        /// </summary>
        public IEnumerable<EAirportRunwayCollection> GetAllRunways(IEFlightSpecification flightSpec)
        {
            IEnumerable<EAirportRunwayCollection> runwayCollection = new List<EAirportRunwayCollection>();
            if (flightSpec == null || flightSpec.User == null)
            {
                return runwayCollection;
            }

            runwayCollection = m_Adapter.GetAllRunways(flightSpec);

            return runwayCollection;
        }

        /// <summary>
        /// Builds a multi-line log entry. A missing airport or preferred runway shows as empty
        /// text, and the selection report follows on its own lines.
        /// </summary>
        private string GetDebugStringForRunwaySelection(IERunwaySelection runwaySelection)
        {
            if (runwaySelection == null)
            {
                return string.Empty;
            }

            var ident = runwaySelection.Airport == null ? string.Empty : runwaySelection.Airport.Identifier;
            var pref = runwaySelection.PreferredRunway == null ? string.Empty : runwaySelection.PreferredRunway.Identifier;
            return
                $"Runway selection for: {ident}{Environment.NewLine}PreferredRunway:{pref}{Environment.NewLine}Report:{Environment.NewLine}{runwaySelection.RunwaySelectionReport}";
        }

        private string GetDebugStringForFlightSpec(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return string.Empty;
            }

            var depAirport = flightSpec.DepartureAirport == null ? string.Empty : flightSpec.DepartureAirport.Identifier;
            var arrAirport = flightSpec.DestinationAirport == null ? string.Empty : flightSpec.DestinationAirport.Identifier;
            // An unset departure time is left out of the message; otherwise the time is printed to
            // the minute.
            var depTime = flightSpec.DepartureTime == DateTime.MinValue ? string.Empty : flightSpec.DepartureTime.ToString("yyyy-MM-dd HH:mm");
            return $"Getting runway selections for flightspec: {flightSpec.Gufi} - {depAirport}-{arrAirport} {depTime}";
        }
        #endregion

        #region Implementation of MGenericManagerBase

        /// <summary>
        /// The four overrides below belong to the base class's repository and adapter-factory path,
        /// which this manager does not use; any base code that reaches them throws
        /// NotSupportedException.
        /// </summary>
        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }

        protected override MGenericCompositeRepository<string, ERunwaySelection> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<string, ERunwaySelection> instantiateRepository(IMGenericAdapter<string, ERunwaySelection> genricAdapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<string, ERunwaySelection> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
