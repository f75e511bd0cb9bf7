/*
 * Keeps one adequate-airport manager per user, created lazily under a lock. Each manager holds a
 * text-file adapter of available airports and a CSV adapter of user-defined entries, both built
 * from application settings. GetAvailableAdequateAirports uses the user-defined entries that match
 * the flight specification when any exist, and otherwise falls back to the text-file list. It then
 * applies the runway rule and the inside-flight-path rule, using a buffer derived from the
 * specification's adequate distance. The buffer is passed between steps through a thread-static
 * field, so it must be set on the same thread before GetBufferDistanceInMeters reads it.
 * Recalculate writes the available list and then the driftdown list back to the specification.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

using ASConfiguration;


using ASInterfaces.UserInterfaces;

using SelnoTix.Utility.ASIoUtility;

using SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASFlight.Mediator.ExtensionMethods;
using SelnoTix.Domain.ASRoute;

using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;

using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public sealed class MAdequateAirportManager
    {
        #region fields

        /// <summary>
        /// Cache keyed by user; entries are only ever added, so each user's manager and its
        /// adapters stay alive for the life of the process.
        /// </summary>
        private static readonly Dictionary<IUser, MAdequateAirportManager> AdequateAirportManagers = new Dictionary<IUser, MAdequateAirportManager>();
        /// <summary>
        /// Serialises the check-and-add, because Dictionary is not thread-safe and two threads
        /// asking for the same user must get one shared instance.
        /// </summary>
        private static readonly object ManagerInstanceLockObject = new object();

        private readonly IMAvailableAdequateAirportTextFileAdapter availableAdequateAirportsAdapter;
        private readonly IMAdequateAirportAdapter userdefinedAdequateAirportsAdapter;

        #endregion

        #region constructor

        /// <summary>
        /// Returns the cached manager for the user and creates it on the first request; a null user
        /// makes the dictionary lookup throw.
        /// </summary>
        public static MAdequateAirportManager GetManagerInstance(IUser user)
        {
            lock (ManagerInstanceLockObject)
            {
                if (!AdequateAirportManagers.ContainsKey(user))
                {
                    AdequateAirportManagers.Add(user, CreateManagerInstance(user));
                }
                return AdequateAirportManagers[user];
            }
        }
        #endregion constructor

        #region getter methods
        /// <summary>
        /// Returns an empty list when the route, the specification, its aircraft or its adequate
        /// distance is null. Otherwise it also sets IsAvailableAdequateAirportListUserDefined on
        /// the specification, and may set DriftdownAirportList.
        /// </summary>
        public IEnumerable<IAirport> GetAvailableAdequateAirports(EFlightRoute route, EFlightSpecification flightSpec)
        {
            IEnumerable<IAirport> filteredAdequateAirports = new List<IAirport>();
            if (flightSpec == null || route == null || flightSpec.Aircraft == null || flightSpec.AdequateDistance == null)
            {
                return filteredAdequateAirports;
            }

            // Stored in a per-thread static field, so concurrent calls for different users keep
            // their own buffer distance.
            AircraftAdequateRangeInNM = flightSpec.AdequateDistance.In(new NauticalMile());

            // Materialised once, so the same user-defined list feeds both the adequate pass and
            // the driftdown pass.
            var userDefinedAdequateAirportsList = userdefinedAdequateAirportsAdapter.GetAdequateAirports().ToList();
            var userdefinedAdequateAirports = userDefinedAdequateAirportsList.Any();

            // Any user-defined entry at all disables the text-file fallback, even when the matcher
            // then finds nothing for this specification.
            filteredAdequateAirports = userdefinedAdequateAirports
                ? ApplyAdequateAirportMatcher(flightSpec, userDefinedAdequateAirportsList)
                : availableAdequateAirportsAdapter.GetAvailableAdequateAirports();
            flightSpec.IsAvailableAdequateAirportListUserDefined = userdefinedAdequateAirports;

            var adequateAirports =
                filteredAdequateAirports.ApplyRunWayRule(flightSpec).ApplyInsideFlightPathRule(route,
                    GetBufferDistanceInMeters());

            IEnumerable<IAirport> filteredDriftdownAirports = userdefinedAdequateAirports
                ? ApplyDriftdownAirportMatcher(flightSpec,
                    userDefinedAdequateAirportsList)
                : new List<IAirport>();
            var driftdownAirports =
                filteredDriftdownAirports.ApplyRunWayRule(flightSpec).ApplyInsideFlightPathRule(route,
                    GetBufferDistanceInMeters());

            // An existing driftdown list is left untouched, and an empty result never replaces
            // null.
            if (flightSpec.DriftdownAirportList == null && driftdownAirports.Any())
            {
                flightSpec.DriftdownAirportList = driftdownAirports;
            }

            return adequateAirports;
        }
        #endregion getter methods

        private static MAdequateAirportManager CreateManagerInstance(IUser user)
        {
            return new MAdequateAirportManager(user);
        }

        private MAdequateAirportManager(IUser user)
        {
            availableAdequateAirportsAdapter = GetAvailableAdequateAirportsAdapter(user);
            userdefinedAdequateAirportsAdapter = GetUserDefinedAdequateAirportsAdapter(user);
        }

        private static IMAvailableAdequateAirportTextFileAdapter GetAvailableAdequateAirportsAdapter(IUser user)
        {
            var userPath = EApplication.GenericInstance.ApplicationSettings.WXDataPath.Path;
            return new MAvailableAdequateAirportTextFileAdapter(user, userPath);
        }

        private static IMAdequateAirportAdapter GetUserDefinedAdequateAirportsAdapter(IUser user)
        {
            return new MAdequateAirportCSVFileAdapter(EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(user.CurrentAccount).Name, user, false);
        }

        /// <summary>
        /// Each thread has its own copy, which starts at 0; a thread that has not yet called
        /// GetAvailableAdequateAirports gets a zero buffer.
        /// </summary>
        [ThreadStatic]
        private static Double aircraftAdequateRangeInNM;

        private static Double AircraftAdequateRangeInNM
        {
            get { return aircraftAdequateRangeInNM; }
            set { aircraftAdequateRangeInNM = value; }
        }

        /// <summary>
        /// Converts nautical miles to metres and rounds to the nearest metre; for example, 200 NM
        /// becomes 200 × 1852 = 370400 m.
        /// </summary>
        private static int GetBufferDistanceInMeters()
        {
            return (int)Math.Round(AircraftAdequateRangeInNM * 1852, 0);
        }

        /// <summary>
        /// Merges the airports of every matching entry into one set keyed by identifier, where a
        /// later duplicate replaces an earlier one. When isDriftdown is true, only entries flagged
        /// as driftdown contribute; when it is false, all matches contribute, including the
        /// driftdown ones.
        /// </summary>
        private static IEnumerable<IAirport> ApplyAirportMatcher(EFlightSpecification flightSpec,
            IEnumerable<EAdequateAirport> baseAirportList, bool isDriftdown )
        {
            //Duplicates are removed
            Dictionary<string, IAirport> uniqueAdequateAirportList = new Dictionary<string, IAirport>();

            var matchingAirports = new EAdequateAirportMatcher(baseAirportList).GetMatches(flightSpec);

            if (matchingAirports != null && matchingAirports.Any())
            {
                foreach (var matchingAirport in matchingAirports)
                {
                    if ( isDriftdown && matchingAirport.IsDriftdown == false) continue;
                    foreach (var airport in matchingAirport.AdequateAirports)
                    {
                        // A null airport yields a null identifier and is skipped by the next
                        // check, as is an empty identifier.
                        var airportIdentifier = airport?.Identifier;

                        if (string.IsNullOrEmpty(airportIdentifier)) continue;

                        if (uniqueAdequateAirportList.ContainsKey(airportIdentifier))
                        {
                            uniqueAdequateAirportList[airportIdentifier] = airport;
                        }
                        else
                        {
                            uniqueAdequateAirportList.Add(airportIdentifier, airport);
                        }
                    }
                }
            }

            return uniqueAdequateAirportList.Values;
        }

        private static IEnumerable<IAirport> ApplyAdequateAirportMatcher(EFlightSpecification flightSpec, IEnumerable<EAdequateAirport> baseAirportList)
        {
            return ApplyAirportMatcher(flightSpec, baseAirportList, false);
        }

        private static IEnumerable<IAirport> ApplyDriftdownAirportMatcher(EFlightSpecification flightSpec, IEnumerable<EAdequateAirport> baseAirportList)
        {
            return ApplyAirportMatcher(flightSpec, baseAirportList, true);
        }

        /// <summary>
        /// Runs GetAvailableAdequateAirports first, which also updates the specification and the
        /// thread's buffer. It then keeps the available airports whose identifier appears in any
        /// user-defined entry flagged as driftdown. Returns an empty list when either set is empty.
        /// </summary>
        public IEnumerable<IAirport> GetDriftdownAirports(EFlightRoute route, EFlightSpecification flightSpec)
        {
            var filteredDriftdownAirports = new List<IAirport>();
            var filteredAdequateAirports = GetAvailableAdequateAirports(route, flightSpec);

            if (filteredAdequateAirports != null && filteredAdequateAirports.Any())
            {
                // These entries are filtered only by their driftdown flag; unlike
                // ApplyDriftdownAirportMatcher, they are not matched against the flight
                // specification.
                var userDefinedAdequateAirports =
                    userdefinedAdequateAirportsAdapter.GetAdequateAirports().Where(a => a.IsDriftdown == true);

                if (userDefinedAdequateAirports.Any())
                {
                    var listOfPossibleDriftdownAirports = new Dictionary<string, IAirport>();

                    foreach (var userDefinedAdequateAirport in userDefinedAdequateAirports)
                    {
                        foreach (var airport in userDefinedAdequateAirport.AdequateAirports)
                        {
                            string airportIdentifier = airport.Identifier;

                            if (string.IsNullOrEmpty(airportIdentifier)) continue;

                            if ( listOfPossibleDriftdownAirports.ContainsKey(airportIdentifier))
                            {
                                listOfPossibleDriftdownAirports[airportIdentifier] = airport;
                            }
                            else
                            {
                                listOfPossibleDriftdownAirports.Add(airportIdentifier, airport);
                            }
                        }
                    }

                    // Intersects by identifier; for example, available {A, B, C} and driftdown {B,
                    // D} give {B}, in the order of the available list.
                    filteredDriftdownAirports = filteredAdequateAirports.Where(a => listOfPossibleDriftdownAirports.Values.ToList().Any(d => d.Identifier == a.Identifier)).ToList();
                }
            }
            return filteredDriftdownAirports;
        }

        /// <summary>
        /// The driftdown assignment overwrites any list that GetAvailableAdequateAirports stored
        /// moments earlier, and GetDriftdownAirports recomputes the available list internally.
        /// </summary>
        public void Recalculate(EFlightRoute route, EFlightSpecification flightSpec)
        {
            if (flightSpec == null || route == null) return;
            flightSpec.AvailableAdequateAirportList = GetAvailableAdequateAirports(route, flightSpec);
            flightSpec.DriftdownAirportList = GetDriftdownAirports(route, flightSpec);
        }
    }
}
