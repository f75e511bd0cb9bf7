/*
 * Asks web services which runways an aircraft should use at each airport of a flight and maps the
 * answers onto the airport's own runway objects. GetRunwaySelections starts a background task for
 * each airport present on the flight specification (departure, destination, two alternates and the
 * take-off alternate), and each task calls the private GetRunwaySelection. It then blocks until
 * all tasks finish. Results go into a thread-safe bag, which keeps no order, so each one is tagged
 * with its airport's role. GetRunwaySelection queries the selection service for take-off or
 * landing, collects the SIDs or STARs marked no-use, and resolves the preferred runway through
 * GetRunway and IsMatch. The deprecated GetAllRunways pair uses the same fan-out but lists every
 * runway the retrieval service returns.
 */
using SelnoTix.Domain.ASFlight.Entity.RunwaySelection;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Unity;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.RunwaySelection
{
    public class MRunwaySelectionWebServiceAdapter : IMRunwaySelectionAdapter, IMUserDataAdapter
    {
        #region Public Events

        public event System.EventHandler DataChanged;

        #endregion Public Events

        #region Public Properties

        public IMDataReloadStrategy ReloadStrategy { get; set; }

        #endregion Public Properties

        #region Private Fields

        private SelnoTix.Utility.ASErrorHandling.ASLog m_Log = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MRunwaySelectionWebServiceAdapter));
        private readonly IUser m_User;

        #endregion Private Fields

        #region Public Constructors

        public MRunwaySelectionWebServiceAdapter(IUser user)
        {
            m_User = user;
        }

        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// The tasks read the same flight specification concurrently, and a null
        /// flightSpecification throws before any task starts. If a service call throws,
        /// Task.WaitAll rethrows it wrapped in an AggregateException once all tasks have ended, and
        /// no list is returned. Airports that fail validation or get no preferred runway are simply
        /// absent from the result.
        /// </summary>
        public IEnumerable<ERunwaySelection> GetRunwaySelections(IEFlightSpecification flightSpecification)
        {
            ConcurrentBag<ERunwaySelection> retval = new ConcurrentBag<ERunwaySelection>();

            // Only airports that are set get a task, so with none set the wait returns at once and
            // the result is an empty list.
            List<Task> tasks = new List<Task>();

            if (flightSpecification.DepartureAirport != null)
            {
                Task departureTask = Task.Run(() =>
                {
                    var rs = GetRunwaySelection(flightSpecification.DepartureAirport, flightSpecification.Aircraft, flightSpecification.User, flightSpecification.DepartureTime, RunwayUsage.TakeOff, flightSpecification.Gufi);
                    if (rs != null)
                    {
                        rs.RunwaySelectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwaySelectionTypes.Departure;
                        retval.Add(rs);
                    }
                });
                tasks.Add(departureTask);
            }

            if (flightSpecification.DestinationAirport != null)
            {
                Task destinationTask = Task.Run(() =>
                {
                    // Landing lookups use the estimated arrival time and fall back to the
                    // departure time when it is unset (DateTime.MinValue).
                    var eta = flightSpecification.EstimatedArrivalTime == DateTime.MinValue ? flightSpecification.DepartureTime : flightSpecification.EstimatedArrivalTime;
                    var rs = GetRunwaySelection(flightSpecification.DestinationAirport, flightSpecification.Aircraft, flightSpecification.User, eta, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (rs != null)
                    {
                        rs.RunwaySelectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwaySelectionTypes.Destination;
                        retval.Add(rs);
                    }
                });
                tasks.Add(destinationTask);
            }

            if (flightSpecification.ALT1 != null)
            {
                Task alt1Task = Task.Run(() =>
                {
                    var eta = flightSpecification.EstimatedArrivalTime == DateTime.MinValue ? flightSpecification.DepartureTime : flightSpecification.EstimatedArrivalTime;
                    var rs = GetRunwaySelection(flightSpecification.ALT1, flightSpecification.Aircraft, flightSpecification.User, eta, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (rs != null)
                    {
                        rs.RunwaySelectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwaySelectionTypes.Alternate1;
                        retval.Add(rs);
                    }
                });
                tasks.Add(alt1Task);
            }

            if (flightSpecification.ALT2 != null)
            {
                Task alt2Task = Task.Run(() =>
                {
                    var eta = flightSpecification.EstimatedArrivalTime == DateTime.MinValue ? flightSpecification.DepartureTime : flightSpecification.EstimatedArrivalTime;
                    var rs = GetRunwaySelection(flightSpecification.ALT2, flightSpecification.Aircraft, flightSpecification.User, eta, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (rs != null)
                    {
                        rs.RunwaySelectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwaySelectionTypes.Alternate2;
                        retval.Add(rs);
                    }
                });
                tasks.Add(alt2Task);
            }

            if (flightSpecification.DALT != null)
            {
                Task daltTask = Task.Run(() =>
                {
                    // The take-off alternate is queried for landing, but at the departure time
                    // rather than the arrival time.
                    var rs = GetRunwaySelection(flightSpecification.DALT, flightSpecification.Aircraft, flightSpecification.User, flightSpecification.DepartureTime, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (rs != null)
                    {
                        rs.RunwaySelectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwaySelectionTypes.TakeOffAlternate;
                        retval.Add(rs);
                    }
                });
                tasks.Add(daltTask);
            }

            // Blocks the calling thread until every started task has finished.
            Task.WaitAll(tasks.ToArray());

            return retval.ToList();
        }

        public void Clean()
        { }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Returns null without calling the service when the user, account, airport, aircraft,
        /// aircraft type or tail number is missing. It also returns null when the service gives no
        /// preferred runway. Service exceptions are logged at debug level and rethrown.
        /// </summary>
        private ERunwaySelection GetRunwaySelection(IAirport airport, IEAircraft aircraft, IUser user, DateTime dateTime, RunwayUsage runwayUsage, Guid gufi)
        {
            // The service is resolved from the shared factory container on every call, before the
            // input is checked.
            SelnoTix.Foundation.ASWebServices.Interfaces.IRunwaySelectionService service = SelnoTix.Foundation.ASWebServices.WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<SelnoTix.Foundation.ASWebServices.Interfaces.IRunwaySelectionServiceFactory>().GetRunwaySelectionService();

            if (user == null || user.CurrentAccount == null || airport == null || aircraft == null || aircraft.Type == null || String.IsNullOrEmpty(aircraft.TailNumber))
            {
                return null;
            }

            // An unset time becomes the current UTC time, a second fallback after the caller's
            // arrival-to-departure substitution, so the service always receives a real timestamp.
            if (dateTime == DateTime.MinValue)
            {
                dateTime = System.DateTime.UtcNow;
            }

            IRunwayInformation preferredRunway = null;

            try
            {
                if (runwayUsage == RunwayUsage.TakeOff)
                {
                    preferredRunway = service.GetSelectedRunwayForTakeOff(user, aircraft.Type.ICAOId, aircraft.TailNumber, airport.Identifier, dateTime, gufi);
                }

                if (runwayUsage == RunwayUsage.Landing)
                {
                    preferredRunway = service.GetSelectedRunwayForLanding(user, aircraft.Type.ICAOId, aircraft.TailNumber, airport.Identifier, dateTime, gufi);
                }
            }
            catch (Exception ex)
            {
                m_Log.DebugFormat("An error occurred getting the preferred runway for airport: {0}\r\n{1}", airport.Identifier, ex.ToString());
                throw ex;
            }

            // A null answer means there is no preferred runway, so no selection is created for
            // this airport.
            if (preferredRunway == null)
            {
                return null;
            }

            var noUseSids = new List<string>();
            var noUseStars = new List<string>();

            // Only the list for the current usage is filled and the other stays empty, so a
            // take-off result carries no no-use STARs and a landing result carries no no-use SIDs.
            if (runwayUsage == RunwayUsage.TakeOff)
            {
                noUseSids = preferredRunway.SidInfoList.Where(si => si.NoUse).Select(si => si.Identifier).ToList();
            }

            if (runwayUsage == RunwayUsage.Landing)
            {
                noUseStars = preferredRunway.StarInfoList.Where(si => si.NoUse).Select(si => si.Identifier).ToList();
            }

            // PreferredRunway is the airport's own runway object and is null when none of the
            // airport's runways matches the service's answer; the selection report is kept as the
            // service returned it.
            ERunwaySelection returnObject = new ERunwaySelection()
            {
                Airport = airport,
                PreferredRunway = GetRunway(preferredRunway, airport),
                NoUseSids = noUseSids,
                NoUseStars = noUseStars,
                RunwaySelectionReport = preferredRunway.RunwaySelectionReport
            };

            return returnObject;
        }

        /// <summary>
        /// Searches the airport's own runway list rather than the service data, so the result is
        /// the object the rest of the flight model uses; the first match wins.
        /// </summary>
        private IRunway GetRunway(IRunwayInformation runway, IAirport airport)
        {
            if (runway == null || airport == null)
            {
                return null;
            }

            return airport.Runways.FirstOrDefault(r => IsMatch(r, runway));
        }

        /// <summary>
        /// Two runways match when the runway's airport identifier equals the service's ICAO
        /// identifier and the names are equal after every "RW" is removed, e.g. "RW24L" and "24L"
        /// both become "24L".
        /// </summary>
        private bool IsMatch(IRunway runway, IRunwayInformation runwayInformation)
        {
            if (runway == null || runwayInformation == null)
            {
                return false;
            }

            // Checking the airport first stops a same-named runway at another airport from
            // matching.
            if (runway.Airport.Identifier != runwayInformation.AirportIcaoIdentifier)
            {
                return false;
            }

            //RW24 vs 24
            return runway.Identifier.Replace("RW", "") == runwayInformation.RunwayIdentifier.Replace("RW", "");
        }

        #endregion Private Methods

        #region Deprecated methods

        /// <summary>
        /// Uses the same concurrent fan-out as GetRunwaySelections, but each result holds all
        /// runways for one airport instead of a single preferred one. No time is sent, and the
        /// take-off alternate is queried for landing. Exceptions surface through Task.WaitAll in
        /// the same way.
        /// </summary>
        public IEnumerable<EAirportRunwayCollection> GetAllRunways(IEFlightSpecification flightSpecification)
        {
            ConcurrentBag<EAirportRunwayCollection> retval = new ConcurrentBag<EAirportRunwayCollection>();

            List<Task> tasks = new List<Task>();

            if (flightSpecification.DepartureAirport != null)
            {
                Task departureTask = Task.Run(() =>
                {
                    var runways = GetAllRunways(flightSpecification.DepartureAirport, flightSpecification.Aircraft, flightSpecification.User, RunwayUsage.TakeOff, flightSpecification.Gufi);
                    if (runways != null)
                    {
                        runways.RunwayCollectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwayCollectionTypes.Departure;
                        retval.Add(runways);
                    }
                });
                tasks.Add(departureTask);
            }

            if (flightSpecification.DestinationAirport != null)
            {
                Task destinationTask = Task.Run(() =>
                {
                    var runways = GetAllRunways(flightSpecification.DestinationAirport, flightSpecification.Aircraft, flightSpecification.User, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (runways != null)
                    {
                        runways.RunwayCollectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwayCollectionTypes.Destination;
                        retval.Add(runways);
                    }
                });
                tasks.Add(destinationTask);
            }

            if (flightSpecification.ALT1 != null)
            {
                Task alt1Task = Task.Run(() =>
                {
                    var runways = GetAllRunways(flightSpecification.ALT1, flightSpecification.Aircraft, flightSpecification.User, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (runways != null)
                    {
                        runways.RunwayCollectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwayCollectionTypes.Alternate1;
                        retval.Add(runways);
                    }
                });
                tasks.Add(alt1Task);
            }

            if (flightSpecification.ALT2 != null)
            {
                Task alt2Task = Task.Run(() =>
                {
                    var runways = GetAllRunways(flightSpecification.ALT2, flightSpecification.Aircraft, flightSpecification.User, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (runways != null)
                    {
                        runways.RunwayCollectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwayCollectionTypes.Alternate2;
                        retval.Add(runways);
                    }
                });
                tasks.Add(alt2Task);
            }

            if (flightSpecification.DALT != null)
            {
                Task daltTask = Task.Run(() =>
                {
                    var runways = GetAllRunways(flightSpecification.DALT, flightSpecification.Aircraft, flightSpecification.User, RunwayUsage.Landing, flightSpecification.Gufi);
                    if (runways != null)
                    {
                        runways.RunwayCollectionType = SelnoTix.Domain.ASInterfaces.EntityInterfaces.RunwayCollectionTypes.TakeOffAlternate;
                        retval.Add(runways);
                    }
                });
                tasks.Add(daltTask);
            }

            Task.WaitAll(tasks.ToArray());

            return retval.ToList();
        }

        /// <summary>
        /// Returns null on the same missing-input checks as GetRunwaySelection, and also for a
        /// usage that is neither take-off nor landing. If the service returns nothing for a valid
        /// usage, the airport still gets an empty collection.
        /// </summary>
        private EAirportRunwayCollection GetAllRunways(IAirport airport, IEAircraft aircraft, IUser user, RunwayUsage runwayUsage, Guid gufi)
        {
            EAirportRunwayCollection runwayCollection = null;

            SelnoTix.Foundation.ASWebServices.Interfaces.IRunwayRetrievalService service = SelnoTix.Foundation.ASWebServices.WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<SelnoTix.Foundation.ASWebServices.Interfaces.IRunwayRetrievalServiceFactory>().GetRunwayRetrievalService();

            IEnumerable<IRunwayInformation> takeOffRunways = null;
            IEnumerable<IRunwayInformation> landingRunways = null;

            if (user == null || user.CurrentAccount == null || airport == null || aircraft == null || aircraft.Type == null || String.IsNullOrEmpty(aircraft.TailNumber))
            {
                return null;
            }

            try
            {
                if (runwayUsage == RunwayUsage.TakeOff)
                {
                    takeOffRunways = service.RetrieveRunwaysForTakeOff(user, aircraft.Type.ICAOId, aircraft.TailNumber, airport.Identifier, gufi);
                }

                if (runwayUsage == RunwayUsage.Landing)
                {
                    landingRunways = service.RetrieveRunwaysForLanding(user, aircraft.Type.ICAOId, aircraft.TailNumber, airport.Identifier, gufi);
                }
            }
            catch (Exception ex)
            {
                m_Log.DebugFormat("An error occurred getting all runways for airport: {0}\r\n{1}", airport.Identifier, ex.ToString());
                throw;
            }

            if (runwayUsage == RunwayUsage.TakeOff)
            {
                runwayCollection = new EAirportRunwayCollection() { Airport = airport };

                if (takeOffRunways != null)
                {
                    foreach (var runway in takeOffRunways)
                    {
                        var retrievedRunway = GetRunway(runway, airport);
                        runwayCollection.AddRunway(retrievedRunway);
                        // Each service runway is mapped to the airport's own runway; when none
                        // matches, null is passed both as the runway and as the key for its no-use
                        // SIDs.
                        runwayCollection.AddNoUseSids(retrievedRunway?.Identifier, runway.SidInfoList.Where(si => si.NoUse).Select(si => si.Identifier));
                    }
                }
            }

            if (runwayUsage == RunwayUsage.Landing)
            {
                // The landing collection starts with an empty no-use STAR dictionary, which the
                // take-off branch does not create.
                runwayCollection = new EAirportRunwayCollection() { Airport = airport, NoUseStars = new Dictionary<string, List<string>>() };

                if (landingRunways != null)
                {
                    foreach (var runway in landingRunways)
                    {
                        var retrievedRunway = GetRunway(runway, airport);
                        runwayCollection.AddRunway(retrievedRunway);
                        // No-use STARs are filed under the matched runway's identifier.
                        runwayCollection.AddNoUseStars(retrievedRunway?.Identifier, runway.StarInfoList.Where(si => si.NoUse).Select(si => si.Identifier));
                    }
                }
            }

            return runwayCollection;
        }

        #endregion Deprecated methods
    }
}
