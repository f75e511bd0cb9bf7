/*
 * Looks up airports from the navigation data valid for a date, merged with user-defined airports
 * loaded from a CSV adapter, and keeps one cached manager per combined user and connection key.
 * GetInstance turns the date into a day handle and then a connection string, builds a key with the
 * user, and creates a manager only when that key is new, all under one static lock. The
 * constructor indexes nav-data airports by Identifier in AirportRepository and takes a one-time
 * copy of the user airports. ICAO lookup uses that index, while GetAllAirports re-reads the
 * nav-data repository on each call and appends user airports. Search, VFR filtering, spatial
 * filtering and SID/STAR listing all build on these two sources.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.Airport
{
    public class AirportManager : IAirportManager
    {
        /// <summary>
        /// A MinValue date means the current UTC time. The date is reduced to a "ddMMyyyy" handle,
        /// so any two times on the same calendar day share one cached connection string. The whole
        /// body runs under the lock because both static dictionaries are read and written here.
        /// </summary>
        public static AirportManager GetInstance(DateTime dateTime, global::ASInterfaces.UserInterfaces.IUser user)
        {
            lock (m_InstanceLock)
            {
                if (dateTime == DateTime.MinValue)
                {
                    dateTime = DateTime.UtcNow;
                }

                string tabHandle = dateTime.ToString("ddMMyyyy");

                // Each day handle resolves its connection string once, and the result is kept for
                // later calls.
                if (!_connectionStrings.ContainsKey(tabHandle))
                {
                    string connectionString = NAVDataHelper.GetLatestValidNAV2ConnectionString(dateTime, true);
                    _connectionStrings.Add(tabHandle, connectionString);
                }

                // The key combines the user and the connection string, not the date. Two days that
                // resolve to the same connection string therefore share one manager per user, and
                // that manager keeps the DateTime of whichever call created it.
                string instanceKey = UserNavDataKeyGenerator.GetCombinedUserConnectionKey(user, _connectionStrings[tabHandle]);

                if (!_instances.ContainsKey(instanceKey))
                {
                    var manager = new AirportManager(dateTime, user);
                    _instances.Add(instanceKey, manager);
                }

                return _instances[instanceKey];
            }
        }

        #region Variables

        private readonly static Dictionary<string, AirportManager> _instances = new Dictionary<string, AirportManager>();
        private readonly static Dictionary<string, string> _connectionStrings = new Dictionary<string, string>();
        /// <summary>
        /// Guards both static dictionaries inside GetInstance.
        /// </summary>
        private static object m_InstanceLock = new object();

        /// <summary>
        /// Filled once in the constructor, so CSV changes made after construction are not seen by
        /// this instance.
        /// </summary>
        private IEnumerable<IAirport> m_UserAirports;

        private DateTime DateTime { get; }
        private global::ASInterfaces.UserInterfaces.IUser User { get; }
        /// <summary>
        /// Built with ToDictionary, so duplicate nav-data identifiers throw during construction.
        /// </summary>
        public Dictionary<string, IAirport> AirportRepository { get; }

        #endregion Variables

        #region CTOR

        private AirportManager(DateTime dateTime, global::ASInterfaces.UserInterfaces.IUser user)
        {
            DateTime = dateTime;
            User = user;

            List<EAirport> navDataAirports = GetNavDataManager().Repository.Airports;

            AirportRepository = navDataAirports.OfType<IAirport>().ToDictionary(a => a.Identifier, a => a);

            // Copying into a List enumerates the adapter result once instead of on every lookup.
            m_UserAirports = new List<IAirport>(GetUserAirports());
        }

        #endregion CTOR

        #region IManager Members

        /// <summary>
        /// Whitespace-only input counts as no search string. Lower match weights sort first, ties
        /// are broken by identifier, and the ordering runs lazily when the caller enumerates the
        /// result.
        /// </summary>
        public IEnumerable<IAirport> SortAirports(string searchString, IEnumerable<IAirport> airports)
        {
            if (!string.IsNullOrWhiteSpace(searchString))
            {
                // Airports with search string in name or identifier appears first
                return airports
                    .OrderBy(airport => airport.SearchStringMatchWeight(searchString))
                    .ThenBy(airport => airport.Identifier);
            }
            else
            {
                // No search string so just sort by identifier
                return airports.OrderBy(airport => airport.Identifier);
            }
        }

        /// <summary>
        /// The nav-data index always wins. A user airport is consulted only when the identifier is
        /// absent from nav data, so a user airport with the same identifier is shadowed. Returns
        /// null when neither source has it.
        /// </summary>
        public IAirport GetAirportByICAO(string airportICAOIdentifier)
        {
            IAirport airport = null;

            // Special check for ICAO and only NavData - since user airports could be double

            if (AirportRepository.ContainsKey(airportICAOIdentifier))
            {
                airport = AirportRepository[airportICAOIdentifier];
            }
            else
            {
                // Check user NavData
                airport = m_UserAirports.FirstOrDefault(ua => ua.Identifier == airportICAOIdentifier);
            }

            return airport;
        }

        /// <summary>
        /// Exact, case-sensitive name match. Nav-data airports come before user airports, so the
        /// first nav-data match wins.
        /// </summary>
        public IAirport GetAirportByName(string airportName)
        {
            return GetAllAirports().FirstOrDefault(a => a.Name == airportName);
        }

        public IAirport GetAirportByIATA(string airportIATAIdentifier)
        {
            return GetAllAirports().FirstOrDefault(a => a.IATA != null && a.IATA == airportIATAIdentifier);
        }

        /// <summary>
        /// With no criteria, all airports are VFR-filtered. With criteria, the filter applies only
        /// when more than one airport matches, so a lone non-IFR match is still returned when VFR
        /// airports are excluded. Duplicate identifiers in the matches make the final ToDictionary
        /// throw.
        /// </summary>
        public IDictionary<string, IAirport> GetAirports(string searchCriteria, bool shouldIncludeVFRAirports)
        {
            IEnumerable<IAirport> matches;

            if (string.IsNullOrEmpty(searchCriteria))
            {
                matches = GetAllAirports();
                matches = ApplyVFRFilter(matches, shouldIncludeVFRAirports);
            }
            else
            {
                matches = GetAirportsByGenericSearch(searchCriteria);

                // Sub optimal solution
                if (matches.Count() > 1)
                {
                    matches = ApplyVFRFilter(matches, shouldIncludeVFRAirports);
                }
            }

            return matches.ToDictionary(a => a.Identifier, a => a);
        }

        /// <summary>
        /// Keeps nav-data order first, then appends user airports that the list does not already
        /// Contain. That check relies on the airports' equality, not on identifier comparison.
        /// </summary>
        public IEnumerable<IAirport> GetAllAirports()
        {
            NavigationManager navigationManager = GetNavDataManager();

            List<IAirport> retval = new List<IAirport>(navigationManager.Repository.Airports);

            if (m_UserAirports.Any())
            {
                IEnumerable<IAirport> toInclude = m_UserAirports.Where(ua => !retval.Contains(ua));
                retval.AddRange(toInclude);
            }

            return retval;
        }

        /// <summary>
        /// Reads the user airports from the shared data directory of the user's current account,
        /// using a new adapter on each call.
        /// </summary>
        public IEnumerable<IAirport> GetUserAirports()
        {
            MUserAirportCSVAdapter userAirportAdapter = new MUserAirportCSVAdapter(((ASPath)ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.ASNotepad, User.CurrentAccount)).Path);
            return userAirportAdapter.GetAllAirports();
        }

        public IEnumerable<IAirport> GetAirportsFromSpatialSearch(string searchCriteria, ASPoint center, double radius, ASLength minRunwayLength)
        {
            // The absolute value makes a negative radius behave like its positive value.
            radius = System.Math.Abs(radius);

            IEnumerable<IAirport> airports = GetAllAirports();
            return getAirportsFromSpatialSearch(airports, searchCriteria, center, radius, minRunwayLength);
        }

        /// <summary>
        /// Same distance filtering as the general spatial search, applied only to the caller's list
        /// and with no text filter.
        /// </summary>
        public IEnumerable<IAirport> GetAirportsFromUserERASearch(IEnumerable<IAirport> userERAAirportList, ASPoint center, double radius, ASLength minRunwayLength)
        {
            radius = System.Math.Abs(radius);

            return getAirportsFromSpatialSearch(userERAAirportList, null, center, radius, minRunwayLength);
        }

        /// <summary>
        /// A minimum length whose base value is zero skips the length filter. Identifier matching
        /// is a case-sensitive substring test.
        /// </summary>
        public IEnumerable<IRunway> GetRunways(IAirport airport, string searchCriteria, ASLength minRunwayLength)
        {
            List<IRunway> runways = new List<IRunway>();

            if (minRunwayLength.BaseValue == 0)
            {
                runways = airport.Runways;
            }
            else
            {
                runways = airport.Runways.Where(r => r.Length >= minRunwayLength).ToList();
            }

            if (string.IsNullOrEmpty(searchCriteria))
            {
                return runways;
            }

            return runways.Where(r => r.Identifier.Contains(searchCriteria));
        }

        /// <summary>
        /// Materialised with ToList, unlike the STAR list.
        /// </summary>
        public IEnumerable<SidStarWrapper> GetSIDListForAirport(IAirport airport, IRunway runway)
        {
            return GetProcedureListForAirport(airport, runway, false).ToList();
        }

        public IEnumerable<SidStarWrapper> GetSTARListForAirport(IAirport airport, IRunway runway)
        {
            return GetProcedureListForAirport(airport, runway, true);
        }

        /// <summary>
        /// For arrivals, simple and multi arrivals are preferred, and any non-approach entry is
        /// used only when none exist. Only procedures connected to the runway's identifier count,
        /// and each non-empty complete path yields one wrapper carrying that path's last point. For
        /// example, a STAR with two complete paths for the runway gives two wrappers.
        /// </summary>
        private IEnumerable<SidStarWrapper> GetProcedureListForAirport(IAirport airport, IRunway runway, bool isLandingAirport)
        {
            var repo = GetNavDataManager().Repository;
            IEnumerable<ESIDSTAR> procedures = null;

            if (isLandingAirport)
            {
                procedures = repo.GetSTARListForAirport(airport).Where(s => s.Type == ESIDSTAR.SIDSTARType.SimpleArrival || s.Type == ESIDSTAR.SIDSTARType.MultiArrival).ToList();

                if (!procedures.Any())
                {
                    procedures = repo.GetSTARListForAirport(airport).Where(s => s.Type != ESIDSTAR.SIDSTARType.Approach).ToList();
                }
            }
            else
            {
                procedures = repo.GetSIDListForAirport(airport);
            }

            List<SidStarWrapper> retval = new List<SidStarWrapper>();

            foreach (var procedure in procedures.Where(p => p.RunwayConnections.Any(r => r.Identifier == runway.Identifier)))
            {
                foreach (var singlePath in procedure.GetCompletePaths(runway))
                {
                    if (singlePath != null && singlePath.Any())
                    {
                        retval.Add(new SidStarWrapper(procedure, runway, singlePath.LastPoint()));
                    }
                }
            }

            return retval;
        }

        #endregion IManager Members

        #region Private members

        /// <summary>
        /// Distance must be strictly below the radius, and results are sorted nearest first.
        /// Without criteria, the airport's longest runway must reach the minimum length. With
        /// criteria, only a case-sensitive identifier substring is required and runway length is
        /// not checked.
        /// </summary>
        private IEnumerable<IAirport> getAirportsFromSpatialSearch(IEnumerable<IAirport> airports, string searchCriteria, ASPoint center,
            double radius, ASLength minRunwayLength)
        {
            List<IAirport> retval = new List<IAirport>();

            if (string.IsNullOrEmpty(searchCriteria))
            {
                ASSphereCoord2D<double> centerPosition = center.SpherePos2D;

                retval = new List<IAirport>(airports
                    .Where(airport => airport.Position.CalcDistanceTo(centerPosition) < radius && ConvertExtensionMethods.LongestRunwayLength(airport) >= minRunwayLength)
                    .OrderBy(airport => airport.Position.CalcDistanceTo(centerPosition))
                    .ToList());
            }
            else
            {
                ASSphereCoord2D<double> centerPosition = center.SpherePos2D;

                retval = new List<IAirport>(airports
                    .Where(airport => airport.Position.CalcDistanceTo(centerPosition) < radius && airport.Identifier.Contains(searchCriteria))
                    .OrderBy(airport => airport.Position.CalcDistanceTo(centerPosition))
                    .ToList());
            }

            return retval;
        }

        private IEnumerable<IAirport> GetAirportsByGenericSearch(string searchCriteria)
        {
            Func<IAirport, bool> filter = GetCombinedAirportSearchCriteria(searchCriteria);
            return GetAllAirports().Where(filter);
        }

        /// <summary>
        /// ICAO, IATA and name tests are ORed together. For example, "ESS" tries an ICAO prefix, an
        /// IATA prefix and a name substring; "ES" tries an ICAO prefix, an IATA prefix and a name
        /// prefix; and "ESSAX" tries only a name substring.
        /// </summary>
        private Func<IAirport, bool> GetCombinedAirportSearchCriteria(string searchCriteria)
        {
            Func<IAirport, bool> retval = GetAirportICAOSearchCriteria(searchCriteria)
                .Or(GetAirportIATASearchCriteria(searchCriteria))
                .Or(GetAirportNameSearchCriteria(searchCriteria));

            return retval;
        }

        private Func<IAirport, bool> GetAirportICAOSearchCriteria(string searchCriteria)
        {
            // Criteria longer than 4 characters cannot match an ICAO identifier, so the test
            // always fails.
            if (string.IsNullOrEmpty(searchCriteria) || searchCriteria.Length > 4)
            {
                return _ => false;
            }

            return a => a.Identifier.StartsWith(searchCriteria);
        }

        private Func<IAirport, bool> GetAirportIATASearchCriteria(string searchCriteria)
        {
            // Criteria longer than 3 characters cannot match an IATA code, and airports without an
            // IATA code never match.
            if (string.IsNullOrEmpty(searchCriteria) || searchCriteria.Length > 3)
            {
                return _ => false;
            }

            return a => a.IATA != null && a.IATA.StartsWith(searchCriteria);
        }

        private Func<IAirport, bool> GetAirportNameSearchCriteria(string searchCriteria)
        {
            if (string.IsNullOrEmpty(searchCriteria))
            {
                return _ => false;
            }

            // Three or more characters match anywhere in the name. Shorter input matches only at
            // the start, which keeps one- and two-letter searches narrow.
            if (searchCriteria.Length >= 3)
            {
                return a => a.Name.Contains(searchCriteria);
            }

            return a => a.Name.StartsWith(searchCriteria);
        }

        private IEnumerable<IAirport> ApplyVFRFilter(IEnumerable<IAirport> airports, bool shouldIncludeVFRAirports)
        {
            // Null or empty input gives a new empty list, never null.
            if (airports == null || !airports.Any())
            {
                return new List<IAirport>();
            }

            if (!shouldIncludeVFRAirports)
            {
                return airports.Where(a => a.IFR);
            }

            return airports;
        }

        /// <summary>
        /// Uses the manager's date, or the current UTC time if it is unset, and always passes true
        /// to the accessor.
        /// </summary>
        private NavigationManager GetNavDataManager()
        {
            if (DateTime == DateTime.MinValue)
            {
                return NavigationDataManagerAccessor.Instance(DateTime.UtcNow, true);
            }

            return NavigationDataManagerAccessor.Instance(DateTime, true);
        }

        #endregion Private members
    }
}
