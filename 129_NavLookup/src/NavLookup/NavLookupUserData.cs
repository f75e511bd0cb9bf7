/*
 * Holds one user's custom airports and user-defined waypoints in memory and answers lookups on
 * them by identifier. The constructor that takes a user loads both lists once. Airports come from
 * the airport manager's user airports and become RoutePoint objects. Waypoints are read from a
 * ten-column usernav.csv in the account's shared custom-navigation directory. Later lookups build
 * fresh RoutePoint objects from the stored waypoints, and a missing CSV makes construction with a
 * user throw.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASNAV.Entity;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.NavLookup;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Legacy.Navigation;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace NavLookup
{
    /** @brief Handles user-specific navigation data and operations. */
    internal class NavLookupUserData
    {
        private List<RoutePoint> customairports; /**< List of user-defined airports. */
        private List<EUserWaypoint> customWaypoints; /**< List of user-defined waypoints. */
        private const string m_Filename = "usernav.csv"; /**< Filename for user-defined navigation data. */

        /// <summary>
        /// The parameterless constructor sets long.MinValue, while the user constructor sets the
        /// user's Id only for a non-null user; a null user leaves the default 0.
        /// </summary>
        public long UserId { get; }

        /** @brief Default constructor for NavLookupUserData. */
        public NavLookupUserData()
        {
            customairports = new List<RoutePoint>();
            customWaypoints = new List<EUserWaypoint>();
            UserId = long.MinValue;
        }

        /**
         * @brief Constructor for NavLookupUserData with user information.
         * @param user The user associated with the navigation data.
         */
        public NavLookupUserData(IUser user)
        {
            // Both lists start empty, so lookups still work when no user is given and nothing is
            // loaded.
            customairports = new List<RoutePoint>();
            customWaypoints = new List<EUserWaypoint>();
            if (user != null)
            {
                // Airports load before waypoints; if waypoint loading throws, the exception leaves
                // the constructor and UserId stays unset.
                LoadCustomAirports(user);
                LoadUserDefinedWaypoints(user);
                UserId = user.Id;
            }
               
        }

        /**
         * @brief Loads user-defined airports from the user's custom airport data.
         * @param user The user whose custom airports are to be loaded.
         */
        private void LoadCustomAirports(IUser user)
        {
            // Fetched as of the current UTC time; each airport becomes a RoutePoint typed
            // CUSTOMAIRPORT.
            IEnumerable<IAirport> userAirports = AirportManager.GetInstance(DateTime.UtcNow, user).GetUserAirports();
            if (userAirports.Count() > 0)
            {
                foreach (IAirport useAp in userAirports)
                {
                    string identifier = useAp.GetIdentifier();
                    double latitude = useAp.Position.Latitude;
                    double longitude = useAp.Position.Longitude;
                    string fir = string.Empty;
                    // A null FIR is stored as an empty string, so the RoutePoint gets an empty FIR
                    // instead of null.
                    if (useAp.FIR != null)
                        fir = useAp.FIR;
                    string name = useAp.DisplayName();
                    // Stored in the letter-plus-four-digit form built by
                    // MagneticVariationDoubleToString, e.g. -15.0 becomes W0150.
                    string magneticVariation = MagneticVariationDoubleToString(useAp.MagneticVariation);
                    string cruiseTable = string.Empty;
                    RoutePoint rp = new RoutePoint()
                    {
                        Identifier = identifier,
                        Latitude = latitude,
                        Longitude = longitude,
                        FIR = fir,
                        Name = name,
                        MagneticVariation = magneticVariation,
                        CruiseTable = cruiseTable,
                        Type = PointType.CUSTOMAIRPORT,
                    };

                    customairports.Add(rp);
                }
            }
        }

        /**
         * @brief Loads user-defined waypoints from the user's custom navigation data file.
         * @param user The user whose custom waypoints are to be loaded.
         * @exception Exception if the user-defined waypoint file is not found or has incorrect column count.
         */
        private void LoadUserDefinedWaypoints(IUser user)
        {
            // The CSV is read from the shared data directory for custom navigation data of the
            // user's current account, joined with a backslash to usernav.csv.
            ASDirectory filepath = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.CUSTOMNAV, user.CurrentAccount);
            ASFileName fileName = new ASFileName($"{filepath}\\{m_Filename}");

            // A missing file is an error rather than an empty waypoint list, so each user passed
            // to the constructor needs this file.
            if (!fileName.Exists)
            {
                throw new Exception(String.Format("{0} not found", fileName.Name));
            }

            CsvMapper<UserDefinedWaypointDTO> csvMapper = CreateUserDefinedWaypointCsvMapper();
            int numberOfMappedColumns = csvMapper.GetHeaders().Length;
            // Compares the mapper's header count with the ten columns 0 to 9 set in
            // CreateUserDefinedWaypointCsvMapper; a mismatch stops loading with an exception.
            if (numberOfMappedColumns != 10)
            {
                throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", m_Filename, numberOfMappedColumns, 10));
            }

            List<UserDefinedWaypointDTO> userDefinedWaypointDatas = ASCSVHelper.readCsvFile(fileName.Name, csvMapper);

            // Replaces the list made in the constructor; rows are appended in file order, and
            // duplicate identifiers stay as separate entries.
            customWaypoints = new List<EUserWaypoint>();

            foreach (UserDefinedWaypointDTO userDefinedWaypointData in userDefinedWaypointDatas)
            {
                // Latitude and longitude are kept as text in the DTO and handed to clsPosition,
                // whose Latitude and Longitude feed the point.
                clsPosition udwPosition = new clsPosition(userDefinedWaypointData.Latitude, userDefinedWaypointData.Longitude);
                // Frequency is written with invariant culture, so a value like 112.3 stays "112.3"
                // whatever the machine's locale.
                EUserWaypoint eUserWaypoint = new EUserWaypoint(
                        new EPoint(-1,
                        udwPosition.Latitude,
                        udwPosition.Longitude,
                        string.Empty,
                        string.Empty,
                        userDefinedWaypointData.Ident,
                        userDefinedWaypointData.Icao,
                        userDefinedWaypointData.MagneticVariation.ToString(),
                        userDefinedWaypointData.Frequency.ToString(CultureInfo.InvariantCulture),
                        userDefinedWaypointData.Name), "U", 6);
                customWaypoints.Add(eUserWaypoint);
            }
        }

        private CsvMapper<UserDefinedWaypointDTO> CreateUserDefinedWaypointCsvMapper()
        {
            CsvMapper<UserDefinedWaypointDTO> userDefinedWaypointMapper = new CsvMapper<UserDefinedWaypointDTO>();

            // Blank cells become 0.0; other text goes to ParsePPSDouble with 0.0 as its fallback,
            // and values are written back with invariant culture.
            MGenericConverter<double> doubleConverter = new MGenericConverter<double>(
                        (str) => !string.IsNullOrWhiteSpace(str) ? PPSNumbers.ParsePPSDouble(str, 0.0d) : 0.0d,
                        (doubleValue) => doubleValue.ToString(CultureInfo.InvariantCulture)
                    );
            // Blank or unparseable cells become 0, and so do numbers outside the short range: "12"
            // gives 12, "40000" gives 0.
            MGenericConverter<short> shortConverter = new MGenericConverter<short>(
                        (str) => { if (string.IsNullOrWhiteSpace(str)) return 0; return short.TryParse(str, out short result) ? result : (short)0; },
                        (doubleValue) => doubleValue.ToString(CultureInfo.InvariantCulture)
                    );

            // Column order of usernav.csv: ident, ICAO code, frequency, latitude, longitude,
            // magnetic variation, type, name, column 8 mapped to NoInUse8, and a comment.
            userDefinedWaypointMapper.SetMapping<string>(0, (udwp => udwp.Ident));
            userDefinedWaypointMapper.SetMapping<string>(1, (udwp => udwp.Icao));
            userDefinedWaypointMapper.SetMapping<double>(2, (udwp => udwp.Frequency));
            userDefinedWaypointMapper.setConverter(2, doubleConverter);
            userDefinedWaypointMapper.SetMapping<string>(3, (udwp => udwp.Latitude));
            userDefinedWaypointMapper.SetMapping<string>(4, (udwp => udwp.Longitude));
            userDefinedWaypointMapper.SetMapping<short>(5, (udwp => udwp.MagneticVariation));
            userDefinedWaypointMapper.setConverter(5, shortConverter);
            userDefinedWaypointMapper.SetMapping<string>(6, (udwp => udwp.Type));
            userDefinedWaypointMapper.SetMapping<string>(7, (udwp => udwp.Name));
            userDefinedWaypointMapper.SetMapping<string>(8, (udwp => udwp.NoInUse8));
            userDefinedWaypointMapper.SetMapping<string>(9, (udwp => udwp.Comment));

            return userDefinedWaypointMapper;
        }

        /**
         * @brief Converts a double magnetic variation value to a string format.
         * @param variation The magnetic variation value in degrees.
         * @return The magnetic variation as a string (e.g., "W0150" or "E0200").
         */
        private string MagneticVariationDoubleToString(double variation)
        {
            // The prefix is W for negative values and E otherwise, so zero gets E. The magnitude
            // is scaled by ten and padded to four digits, e.g. 20.0 gives E0200 and -3.47 gives
            // W0035.
            string magneticVariation = "";
            if (variation < 0)
            {
                magneticVariation = "W";
            }
            else
            {
                magneticVariation = "E";
            }
            magneticVariation += string.Format("{0:0000}", Math.Abs(variation * 10));
            return magneticVariation;
        }

        /**
         * @brief Retrieves a user-defined airport based on its identifier.
         * @param airport The airport identifier.
         * @return A RoutePoint object representing the user-defined airport, or null if not found.
         */
        public RoutePoint GetUserAirport(string airport)
        {
            // A linear scan returns the first airport whose identifier matches exactly and
            // case-sensitively, and null when none does.
            foreach (RoutePoint result in customairports)
            {
                if (result.Identifier == airport)
                    return result;
            }

            return null;
        }

        /**
         * @brief Retrieves user-defined waypoints based on an ATC route element.
         * @param point The ATC route element.
         * @return An enumerable collection of RoutePoint objects representing user-defined waypoints.
         */
        public IEnumerable<RoutePoint> GetUserDefinedWaypoint(string point)
        {
            // A query matches a waypoint by its identifier or by that identifier with a leading
            // asterisk, so "*ABC" and "ABC" both find waypoint ABC.
            if (customWaypoints == null || !customWaypoints.Any(wp => wp.Identifier == point || "*" + wp.Identifier == point))
            {
                return Enumerable.Empty<RoutePoint>();
            }
            
            var routes = new List<RoutePoint>();

            // Every matching entry is returned, so duplicate identifiers from the CSV yield
            // several points.
            foreach (IPoint waypoint in customWaypoints.Where(wp => wp.Identifier == point || "*" + wp.Identifier == point))
            {
                // New RoutePoint objects are built on each call and typed CUSTOMAIRPORT like user
                // airports, with no cruise table set.
                RoutePoint r = new RoutePoint()
                {
                    Identifier = waypoint.Identifier,
                    Latitude = waypoint.Position.Latitude,
                    Longitude = waypoint.Position.Longitude,
                    FIR = waypoint.FIR,
                    Name = waypoint.Name,
                    MagneticVariation = waypoint.MagneticVariationString,
                    Type = PointType.CUSTOMAIRPORT
                };

                routes.Add(r);
            }

            return routes;
        }
        public bool IsUserDefinedWaypoint(string point)
        {
            if (customWaypoints == null)
            {
                return false;
            }
            



            // Uses the same plain-or-asterisk matching as GetUserDefinedWaypoint, so this is true
            // exactly when that method returns a non-empty result.
            return customWaypoints.Any(wp => wp.Identifier == point || "*" + wp.Identifier == point);
        }
    }
}
