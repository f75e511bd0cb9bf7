/*
 * Supplies SID and STAR availability entries for flights and keeps process-wide lists of
 * procedures marked as not to be used. Instance calls load the entries through an adapter built
 * over the current account's data directory, then filter them with a matcher against a flight
 * specification. ResolveAvailabilitiesWithPointIds expands entries that name only a point into one
 * copy per departure SID or arrival STAR passing through that point, using navigation data for the
 * departure time. The NoUse registries are static and shared by all instances and users. Each is
 * keyed by account name and airport code and guarded by its own lock.
 */
namespace SelnoTix.Domain.ASFlight.Mediator
{
    using SelnoTix.Domain.ASFlight.Entity.FlightSIDSTARAvailability;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability;
    using SelnoTix.Domain.ASLocation;
    using SelnoTix.Domain.ASLocation.Locator;
    using SelnoTix.Domain.ASMediator.Managers;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.NavigationDatabase.Entity;
    using SelnoTix.NavigationDatabase.Interfaces;
    using global::ASInterfaces.ManagerInterfaces;
    using global::ASInterfaces.UserInterfaces;
    using LumenWorks.Framework.IO.Csv;
    using global::SelnoTix.NavigationDatabase.Route;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Text;

    public class MSIDSTARAvailabilityManager : MBaseUserManager<string, ASFlight.Entity.FlightSIDSTARAvailability.ESIDSTARAvailability>, IMSIDSTARAvailabilityManager
    {
        /// <summary>
        /// Shared logger; here only the NoUse registration methods write to it.
        /// </summary>
        private static SelnoTix.Utility.ASErrorHandling.ASLog s_Log = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MSIDSTARAvailabilityManager));

        /// <summary>
        /// Created once in the constructor; every GetSIDSTARAvailability call loads fresh data
        /// through it.
        /// </summary>
        private readonly SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability.IMSIDSTARAvailabilityAdapter m_Adapter;
        /// <summary>
        /// Replaced on every GetSIDSTARAvailability call, so it holds only the last matcher built.
        /// </summary>
        private ESIDSTARAvailabilityMatcher m_Matcher;
        /// <summary>
        /// Maps account name to airport code to an inner key, which maps to a list of strings; the
        /// log output labels the inner key as a runway. Null until the first AddNoUseStars.
        /// </summary>
        private static Dictionary<string, Dictionary<string, Dictionary<string, List<string>>>> s_NoUseStars;
        /// <summary>
        /// Same shape for SIDs; created by the first AddNoUseSids.
        /// </summary>
        private static Dictionary<string, Dictionary<string, Dictionary<string, List<string>>>> s_NoUseSids;
        /// <summary>
        /// Separate locks let STAR and SID registry work proceed without blocking each other; every
        /// read and write of a registry takes its lock.
        /// </summary>
        private static readonly object s_NoUseStars_LockObject = new object();
        private static readonly object s_NoUseSids_LockObject = new object();

        internal MSIDSTARAvailabilityManager(SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IUserSpecificManagersRepository owner, global::ASInterfaces.UserInterfaces.IUser user)
            : base(user)
        {
            this.m_Adapter = this.getAdapter();
        }

        /// <summary>
        /// Uses the repository's user, which decides the account whose data directory is loaded;
        /// the overload below lets the caller pass another user.
        /// </summary>
        public static IMSIDSTARAvailabilityManager CreateManagerInstance(SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IUserSpecificManagersRepository owner)
        {
            return new MSIDSTARAvailabilityManager(owner, owner.User);
        }

        public static IMSIDSTARAvailabilityManager CreateManagerInstance(SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IUserSpecificManagersRepository owner, global::ASInterfaces.UserInterfaces.IUser user)
        {
            return new MSIDSTARAvailabilityManager(owner, user);
        }

        public IEnumerable<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability> GetSIDSTARAvailability(SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEFlightSpecification flightSpec)
        {
            // The matcher is rebuilt from freshly loaded entries on each call, so changes in the
            // adapter's data show up without a cache flag.
            this.m_Matcher = new ESIDSTARAvailabilityMatcher(this.m_Adapter.GetSIDSTARAvailability());
            // The as cast yields null for any specification that is not an EFlightSpecification,
            // and the matcher then receives that null.
            return this.m_Matcher.GetSIDSTARAvailability(flightSpec as SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification);
        }

        public IEnumerable<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability> ResolveAvailabilitiesWithPointIds(IEnumerable<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability> availabilities, DateTime departureTime, IAirport departureAirport, IAirport destinationAirport)
        {
            // Returns the input unchanged when an argument is missing, the time is unset, or no
            // entry has a point id without a procedure identifier. Only such point-only entries
            // are expanded below.
            if (availabilities == null || departureAirport == null || destinationAirport == null || departureTime == DateTime.MinValue || !availabilities.Any(a => string.IsNullOrEmpty(a.ProcedureIdent) && !string.IsNullOrEmpty(a.PointId)))
            {
                return availabilities;
            }

            // Navigation data is taken for the departure time, so the procedure lists match the
            // data valid on that date.
            NavigationRepository repository = NavigationDataManagerAccessor.Instance(departureTime, true).Repository;
            // Airports are matched by identifier. FirstOrDefault gives null when the repository
            // has no such airport, and that null is passed to the procedure list calls.
            EAirport depAp = repository.Airports.FirstOrDefault(a => (a.Identifier == departureAirport.Identifier));
            EAirport destAp = repository.Airports.FirstOrDefault(a => (a.Identifier == destinationAirport.Identifier));

            IEnumerable<ESIDSTAR> depSids = repository.GetSIDListForAirport(depAp, null, false);
            IEnumerable<ESIDSTAR> arrStars = repository.GetSTARListForAirport(destAp, null);

            List<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability> newAvailabilities = new List<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability>();
            // Example: take an entry with PointId "ABC" and no procedure, where two departure SIDs
            // and one arrival STAR list "ABC" among their enroute points. That entry gives three
            // new entries, one per procedure.
            foreach (var availability in availabilities.Where(a => string.IsNullOrEmpty(a.ProcedureIdent) && !string.IsNullOrEmpty(a.PointId)))
            {
                // ToList takes a snapshot of the matching SIDs; null enroute points are skipped by
                // the comparison.
                foreach (ESIDSTAR sid in depSids.Where(sid => sid.EnroutePoints.Any(e => e != null && e.Identifier == availability.PointId)).ToList())
                {
                    SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability newAvailability = this.CreateAvailabilityInstance(availability, sid);
                    if (newAvailability != null)
                    {
                        newAvailabilities.Add(newAvailability);
                    }
                }

                // Each entry is checked against both lists, so a point used by a SID and by a STAR
                // produces copies for both.
                foreach (ESIDSTAR star in arrStars.Where(star => star.EnroutePoints.Any(e => e != null && e.Identifier == availability.PointId)).ToList())
                {
                    SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability newAvailability = this.CreateAvailabilityInstance(availability, star);
                    if (newAvailability != null)
                    {
                        newAvailabilities.Add(newAvailability);
                    }
                }
            }

            // The originals, including the point-only entries, come first and the expanded copies
            // follow; the input sequence itself is not modified.
            List<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability> allAvailabilities = availabilities.ToList();
            allAvailabilities.AddRange(newAvailabilities);

            return allAvailabilities;
        }

        private SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability CreateAvailabilityInstance(SelnoTix.Domain.ASInterfaces.EntityInterfaces.IESIDSTARAvailability availability, ESIDSTAR procedure)
        {
            // A null input is returned as it is; with a null procedure the original comes back
            // instead of a copy.
            if (availability == null || procedure == null)
            {
                return availability;
            }

            // Only the listed properties are carried into a new ESIDSTARAvailability, whatever the
            // input's type; ProcedureIdent takes the procedure's identifier.
            var newAvailability = new ESIDSTARAvailability()
            {
                Airport = availability.Airport,
                IsAvailable = availability.IsAvailable,
                FromTime = availability.FromTime,
                FromToAirport = availability.FromToAirport,
                PointId = availability.PointId,
                Remarks = availability.Remarks,
                Runway = availability.Runway,
                ToTime = availability.ToTime,
                TypeOfAircraft = availability.TypeOfAircraft,
                Weekdays = availability.Weekdays,
                ProcedureIdent = procedure.Identifier
            };

            return newAvailability;
        }

        private SelnoTix.Domain.ASFlight.Mediator.Adapters.SIDSTARAvailability.IMSIDSTARAvailabilityAdapter getAdapter()
        {
            // The current account's default location resolves to a directory address, and the CSV
            // adapter is built on its path; the casts assume the locator returns these types.
            MDirectoryAddress sidStarAvailabilityPath = (MDirectoryAddress)((MLocator)MSIDSTARAvailabilityLocator.Instance).ResolveLocation((SelnoTix.Domain.ASInterfaces.EntityInterfaces.ILocation)MSIDSTARAvailabilityDefaultLocation.Create(this.User.CurrentAccount));
            return new MSIDSTARAvailabilityCSVAdapter(sidStarAvailabilityPath.Path, this.User);
        }

        /// <summary>
        /// Adds NoUse STARs to the s_NoUseStars dictionary.
        /// </summary>
        public static void AddNoUseStars(IUser user, string airportIcaoCode, IDictionary<string, List<string>> noUseStars)
        {
            // The whole check-and-add sequence runs under the lock, so two callers cannot create
            // the same level twice.
            lock (s_NoUseStars_LockObject)
            {
                if (s_NoUseStars == null)
                {
                    s_NoUseStars = new Dictionary<string, Dictionary<string, Dictionary<string, List<string>>>>();
                }

                if (!s_NoUseStars.ContainsKey(user.CurrentAccount.Name))
                {
                    s_NoUseStars.Add(user.CurrentAccount.Name, new Dictionary<string, Dictionary<string, List<string>>>());
                }

                if (!s_NoUseStars[user.CurrentAccount.Name].ContainsKey(airportIcaoCode))
                {
                    s_NoUseStars[user.CurrentAccount.Name].Add(airportIcaoCode, new Dictionary<string, List<string>>());
                }

                var addedStars = new Dictionary<string, List<string>>();
                // Keys already stored keep their first list, and incoming lists for them are
                // ignored. For example, with "27" stored and "27" and "09" incoming, only "09" is
                // added and logged. Lists are stored by reference, not copied.
                foreach (var star in noUseStars.Keys)
                {
                    if (!s_NoUseStars[user.CurrentAccount.Name][airportIcaoCode].ContainsKey(star))
                    {
                        s_NoUseStars[user.CurrentAccount.Name][airportIcaoCode].Add(star, noUseStars[star]);
                        addedStars.Add(star, noUseStars[star]);
                    }
                }
                // Only newly added keys are logged, so repeating a call with the same data logs
                // nothing.
                if (addedStars.Any())
                {
                    s_Log.DebugFormat("NoUse Stars added for airportIcaoCode: {0} - {1}", airportIcaoCode,
                        GetListAsString(addedStars));
                }
            }
        }

        /// <summary>
        /// Formats each key as "key:" followed by its items, each prefixed with ";", then appends
        /// the key count. For {"27": ["A","B"]} the result is "27:;A;B - 1 runways in total". Null
        /// or empty input gives an empty string.
        /// </summary>
        private static string GetListAsString(Dictionary<string, List<string>> stringList)
        {
            if (stringList == null || !stringList.Any())
            {
                return string.Empty;
            }

            StringBuilder returnList = new StringBuilder();
            foreach(var rwy in stringList.Keys)
            {
                returnList.Append(rwy + ":");
                foreach (var star in stringList[rwy])
                {
                    if (returnList.Length == 0)
                        returnList.Append(star);
                    else
                        returnList.Append(string.Format(";{0}", star));
                }
            }
            returnList.Append(string.Format(" - {0} runways in total", stringList.Count()));
            return returnList.ToString();
        }

        /// <summary>
        /// Returns a copy of the stored dictionary for the account and airport, or a new empty one that is
        /// not stored.
        /// </summary>
        public static Dictionary<string, List<string>> GetNoUseStars(IUser user, string airportIcaoCode)
        {
            // Only the dictionary is copied; its List values are the same objects held in the
            // registry, so changes to them show up there.
            lock (s_NoUseStars_LockObject)
            {
                // An unknown account or airport yields a fresh empty dictionary, so nothing added
                // to it reaches the registry.
                if (s_NoUseStars == null || !s_NoUseStars.ContainsKey(user.CurrentAccount.Name) || !s_NoUseStars[user.CurrentAccount.Name].ContainsKey(airportIcaoCode))
                {
                    return new Dictionary<string, List<string>>();
                }

                // A copy is returned, so callers can use it after the lock has been
                // released.
                return new Dictionary<string, List<string>>(s_NoUseStars[user.CurrentAccount.Name][airportIcaoCode]);
            }
        }

        /// <summary>
        /// Returns a copy of every airport's entries for the user's account, and an empty one
        /// that is not stored is returned when nothing is recorded.
        /// </summary>
        public static Dictionary<string, Dictionary<string, List<string>>> GetAllNoUseStarsForUser(IUser user)
        {
            lock (s_NoUseStars_LockObject)
            {
                // An unknown account yields a fresh, unstored dictionary.
                if (s_NoUseStars == null || !s_NoUseStars.ContainsKey(user.CurrentAccount.Name))
                {
                    return new Dictionary<string, Dictionary<string, List<string>>>();
                }

                // New outer and per-airport dictionaries are built, but the List values are still
                // shared with the registry.
                return s_NoUseStars[user.CurrentAccount.Name].ToDictionary(kv => kv.Key, kv => new Dictionary<string, List<string>>(kv.Value));
            }
        }

        /// <summary>
        /// Adds NoUse SIDs to the s_NoUseSids dictionary.
        /// </summary>
        public static void AddNoUseSids(IUser user, string airportIcaoCode, IDictionary<string, List<string>> noUseSids)
        {
            // Follows the same steps as AddNoUseStars under the SID lock: levels are created on
            // demand and the first stored key wins.
            lock (s_NoUseSids_LockObject)
            {
                if (s_NoUseSids == null)
                {
                    s_NoUseSids = new Dictionary<string, Dictionary<string, Dictionary<string, List<string>>>>();
                }

                if (!s_NoUseSids.ContainsKey(user.CurrentAccount.Name))
                {
                    s_NoUseSids.Add(user.CurrentAccount.Name, new Dictionary<string, Dictionary<string, List<string>>>());
                }

                if (!s_NoUseSids[user.CurrentAccount.Name].ContainsKey(airportIcaoCode))
                {
                    s_NoUseSids[user.CurrentAccount.Name].Add(airportIcaoCode, new Dictionary<string, List<string>>());
                }

                var addedSids = new Dictionary<string, List<string>>();
                foreach (var sid in noUseSids.Keys)
                {
                    if (!s_NoUseSids[user.CurrentAccount.Name][airportIcaoCode].ContainsKey(sid))
                    {
                        s_NoUseSids[user.CurrentAccount.Name][airportIcaoCode].Add(sid, noUseSids[sid]);
                        addedSids.Add(sid, noUseSids[sid]);
                    }
                }
                // Only newly added keys are logged.
                if (addedSids.Any())
                {
                    s_Log.DebugFormat("NoUse Sids added for airportIcaoCode: {0} - {1}", airportIcaoCode,
                        GetListAsString(addedSids));
                }
            }
        }

        /// <summary>
        /// Returns a copy of the stored dictionary for the account and airport, or a new empty one
        /// that is not stored. The List values inside the copy are shared with the registry.
        /// </summary>
        public static Dictionary<string, List<string>> GetNoUseSids(IUser user, string airportIcaoCode)
        {
            lock (s_NoUseSids_LockObject)
            {
                if (s_NoUseSids == null || !s_NoUseSids.ContainsKey(user.CurrentAccount.Name) || !s_NoUseSids[user.CurrentAccount.Name].ContainsKey(airportIcaoCode))
                {
                    return new Dictionary<string, List<string>>();
                }

                // A copy is returned, so callers can use it after the lock has been
                // released.
                return new Dictionary<string, List<string>>(s_NoUseSids[user.CurrentAccount.Name][airportIcaoCode]);
            }
        }

        /// <summary>
        /// Returns a copy of every airport's entries for the user's account, and an empty one
        /// that is not stored is returned when nothing is recorded.
        /// </summary>
        public static Dictionary<string, Dictionary<string, List<string>>> GetAllNoUseSidsForUser(IUser user)
        {
            lock (s_NoUseSids_LockObject)
            {
                if (s_NoUseSids == null || !s_NoUseSids.ContainsKey(user.CurrentAccount.Name))
                {
                    return new Dictionary<string, Dictionary<string, List<string>>>();
                }

                // Copies the outer and per-airport dictionaries for the account; the lists inside
                // stay shared with the registry.
                return s_NoUseSids[user.CurrentAccount.Name].ToDictionary(kv => kv.Key, kv => new Dictionary<string, List<string>>(kv.Value));
            }
        }
    }
}
