using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.NavLookup;
using NavLookup.Converter;
using SelnoTix.Utility.AtcRouteResolver;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using IPath = SelnoTix.Domain.ASInterfaces.EntityInterfaces.IPath;

namespace NavLookup
{
    /** @brief Provides services for looking up navigational information, including airports, navigation points, airways, SIDs, and STARs. */
    public class NavLookupService : INavLookupService, IPPS8NavLookupService
    {
        /** @brief Gets the common navigation data used by the service. */
        internal NavLookupCommonData NavData { get; private set; }
        /** @brief Gets the user-specific data associated with the service. */
        internal NavLookupUserData UserData { get; private set; }

        /** @brief A static counter to track the number of active NavLookupService instances. */
        public static int instanceCounter = 0;

        /** @brief Gets the ID of the user associated with this service instance. */
        public long UserId { get; private set; }

        /**
         * @brief Initializes a new instance of the NavLookupService class for the current time.
         */
        public NavLookupService()
        {
            // Uses local time, not UTC, as the reference time for the navigation data.
            Initialize(DateTime.Now, user: null);
        }
        
        public NavLookupService(DateTime time)
        {
            Initialize(time, user: null);
        }
        
        /// <summary>
        /// Common data is chosen by the reference time; user data is loaded only when user is not
        /// null.
        /// </summary>
        public NavLookupService(DateTime time, IUser user)
        {
            Initialize(time, user);
        }
        
        /// <summary>
        /// Common data is chosen by connection string rather than by time.
        /// </summary>
        public NavLookupService(string connectionString)
        {
            Initialize(connectionString, user: null);
        }
        
        public NavLookupService(string connectionString, IUser user)
        {
            Initialize(connectionString, user);
        }

        /// <summary>
        /// Every call builds a new service; the factory methods do not cache or share instances.
        /// </summary>
        public static IPPS8NavLookupService Instance(DateTime time)
        {
            return new NavLookupService(time);
        }
        
        public static IPPS8NavLookupService Instance(DateTime time, IUser user)
        {
            return new NavLookupService(time, user);
        }

        public static IPPS8NavLookupService Instance(string connectionString)
        {
            return new NavLookupService(connectionString);
        }
        
        public static IPPS8NavLookupService Instance(string connectionString, IUser user)
        {
            return new NavLookupService(connectionString, user);
        }

        /** @brief Gets the database connection string used by the service. */
        public string ConnString { get => NavData != null ? NavData.ConnStr : string.Empty; }

        /**
         * @brief Destructor for the NavLookupService class.
         * @details Decrements the instance counter when the service is destroyed.
         */
        ~NavLookupService()
        {
            // Balances the increment in Initialize; the count drops only when the instance is
            // finalized by the garbage collector, not when the caller stops using it.
            Interlocked.Decrement(ref instanceCounter);
        }

        /**
         * @brief Updates the user-specific data in the service.
         * @param user The user associated with the data.
         */
        public void UpdateUserData(IUser user)
        {
            // A null user leaves the current UserData and UserId unchanged, so an instance created
            // without a user keeps UserData null.
            if (user != null)
            {
                // User data comes from the accessor keyed by the user, so several service
                // instances can share it.
                UserData = NavLookupDataAccessor.GetUserDataInstance(user);
                // Set after UserData, so UserId stays at the sentinel if the accessor throws.
                UserId = user.Id;
            }
        }

        /**
         * @brief Initializes the service with a reference time and user information.
         * @param time The time for which the navigation data is valid.
         * @param user The user associated with the service.
         */
        protected void Initialize(DateTime time, IUser user = null)
        {
            // Counted before loading data, so the counter also includes instances whose data load
            // then throws.
            Interlocked.Increment(ref instanceCounter);

            // The accessor decides whether common data for this time is shared with other
            // instances.
            NavData = NavLookupDataAccessor.GetCommonDataInstance(time);
            // long.MinValue marks "no user" until UpdateUserData assigns a real id.
            UserId = long.MinValue;
            UpdateUserData(user);
        }

        /// <summary>
        /// Same sequence as the time-based overload; only the key for the common data differs.
        /// </summary>
        protected void Initialize(string connectionString, IUser user = null)
        {
            Interlocked.Increment(ref instanceCounter);

            // Common data is keyed by connection string in this overload.
            NavData = NavLookupDataAccessor.GetCommonDataInstance(connectionString);
            UserId = long.MinValue;
            UpdateUserData(user);
        }

        /**
         * @brief Checks if a given ATC route element is an airway.
         * @param atcRouteElement The ATC route element to check.
         * @return true if the element is an airway, false otherwise.
         */
        public bool IsAirway(string atcRouteElement)
        {
            // All these checks go to the common data, which is always set after construction.
            return NavData.IsAirway(atcRouteElement);
        }

        /**
         * @brief Checks if a given ATC route element is a SID (Standard Instrument Departure).
         * @param atcRouteElement The ATC route element to check.
         * @param dep The departure airport identifier.
         * @return true if the element is a SID, false otherwise.
         */
        public bool IsSID(string atcRouteElement, string dep)
        {
            return NavData.IsSID(atcRouteElement, dep);
        }

        /**
         * @brief Checks if a given ATC route element is a STAR (Standard Terminal Arrival Route).
         * @param atcRouteElement The ATC route element to check.
         * @param dest The destination airport identifier.
         * @return true if the element is a STAR, false otherwise.
         */
        public bool IsSTAR(string atcRouteElement, string dest)
        {
            return NavData.IsSTAR(atcRouteElement, dest);
        }

        /**
         * @brief Checks if a given ATC route element is a waypoint.
         * 
         * This method delegates the check to the underlying `NavData` object.
         *
         * @param atcRouteElement The ATC route element to check.
         * @return True if the element is a waypoint, false otherwise.
         */
        public bool IsWaypoint(string atcRouteElement)
        {
            return NavData.IsWaypoint(atcRouteElement);
        }

        /**
         * @brief Checks if a given waypoint identifier corresponds to a user-defined waypoint.
         *
         * This method utilizes the `IsUserDefinedWaypoint` function within the `UserData` class.
         *
         * @param atcRouteElement The waypoint identifier to check.
         * @return True if the waypoint is user-defined, false otherwise.
         */
        public bool IsUserDefinedWaypoint(string atcRouteElement)
        {
            // Relies on UserData, which stays null when the service was built without a user; such
            // calls then answer false.
            return UserData != null && UserData.IsUserDefinedWaypoint(atcRouteElement);
        }

        /**
         * @brief Checks if a given DateTime is valid.
         * 
         * This method verifies the validity of the provided DateTime object.
         *
         * @param dateTime The DateTime object to check.
         * @return True if the DateTime is valid, false otherwise.
         */
        public bool IsValid(DateTime dateTime)
        {
            // Delegates to the common data, whose validity is tied to the time or connection it
            // was loaded for.
            return NavData.IsValid(dateTime);
        }

        /**
         * @inheritdoc
         * @brief Retrieves an airport based on its identifier.
         *
         * This method first attempts to retrieve the airport from the common NavData.
         * If not found, it checks the user-defined airports within UserData.
         * The retrieved `RoutePoint` object is then converted to an `IATCRoutePoint` object using `NavLookupConverter`.
         *
         * @param airport The airport identifier.
         * @return An `IATCRoutePoint` object representing the airport.
         */
        IATCRoutePoint IPPS8NavLookupService.GetAirport(string airport)
        {
            // The shared database takes precedence: a user airport with the same identifier is
            // only used when the database has none.
            RoutePoint result = NavData.GetAirport(airport);

            // Guards against the no-user case, unlike the waypoint methods.
            if (result == null && UserData != null)
                result = UserData.GetUserAirport(airport);

            // Receives null when neither source knows the airport; the converter decides what that
            // maps to.
            return NavLookupConverter.ConvertATCRoutePoint(result);
        }

        /**
         * @inheritdoc
         * @brief Retrieves user-defined waypoints based on an ATC route element.
         *
         * This method fetches user-defined waypoints from the `UserData` class
         * and converts each `RoutePoint` object into an `IATCRoutePoint` object
         * using `NavLookupConverter`.
         *
         * @param atcRouteElement The ATC route element.
         * @return An enumerable collection of `IATCRoutePoint` objects representing user-defined waypoints.
         */
        IEnumerable<IATCRoutePoint> IPPS8NavLookupService.GetUserDefinedWaypoint(string atcRouteElement)
        {
            // The query is lazy, so conversion runs only when the caller enumerates it; a null
            // UserData throws here immediately though.
            return from u in UserData.GetUserDefinedWaypoint(atcRouteElement)
                   select NavLookupConverter.ConvertATCRoutePoint(u);
        }

        /**
         * @inheritdoc
         * @brief Retrieves navigation points based on an ATC route element.
         *
         * This method fetches navigation points from the `NavData` class
         * and converts each `RoutePoint` object into an `IATCRoutePoint` object
         * using `NavLookupConverter`.
         *
         * @param atcRouteElement The ATC route element.
         * @return An enumerable collection of `IATCRoutePoint` objects representing navigation points.
         */
        IEnumerable<IATCRoutePoint> IPPS8NavLookupService.GetNavPoint(string atcRouteElement)
        {
            // Conversion is deferred until enumeration, as above.
            return from n in NavData.GetNavPoint(atcRouteElement)
                   select NavLookupConverter.ConvertATCRoutePoint(n);
        }

        /**
         * @inheritdoc
         * @brief Retrieves SID (Standard Instrument Departure) information.
         *
         * This method fetches SID information from the `NavData` class
         * and converts each path into an `IPath` object
         * using `NavLookupConverter`.
         *
         * @param sid The SID identifier.
         * @param next The next route element.
         * @param dep The departure airport identifier.
         * @param rw The runway identifier.
         * @return An enumerable collection of `IPath` objects representing SID information.
         */
        IEnumerable<IPath> IPPS8NavLookupService.GetSid(string sid, string next, string dep, string rw)
        {
            // Deferred; each SID path is converted only as it is enumerated.
            return from s in NavData.GetSid(sid, next, dep, rw)
                   select NavLookupConverter.ConvertSid(s);
        }

        /**
         * @inheritdoc
         * @brief Retrieves STAR (Standard Terminal Arrival Route) information.
         *
         * This method fetches STAR information from the `NavData` class
         * and converts each path into an `IPath` object
         * using `NavLookupConverter`.
         *
         * @param star The STAR identifier.
         * @param prev The previous route element.
         * @param dest The destination airport identifier.
         * @param rw The runway identifier.
         * @return An enumerable collection of `IPath` objects representing STAR information.
         */
        IEnumerable<IPath> IPPS8NavLookupService.GetStar(string star, string prev, string dest, string rw)
        {
            // Deferred; each STAR path is converted only as it is enumerated.
            return from s in NavData.GetStar(star, prev, dest, rw)
                   select NavLookupConverter.ConvertStar(s);
        }

        /*** @cond Public methods
        @defgroup Methods Public methods
        @{ */

        /**
             * @brief Retrieves an airport based on its identifier.
             *
             * This method retrieves the airport from the common NavData.
             *
             * @param airport The airport identifier.
             * @return A RoutePoint object representing the airport, or null if not found.
             */
        public RoutePoint GetAirport(string airport)
        {
            // Unlike the explicit interface version, this looks only at the common data and never
            // falls back to user airports.
            return NavData.GetAirport(airport);

        }

        /*
         * Get UserDefinedWaypoint(s)
         */

        /**
         * @brief Retrieves user-defined waypoints based on an ATC route element.
         *
         * This method fetches user-defined waypoints from the `UserData` class.
         *
         * @param atcRouteElement The ATC route element.
         * @return An enumerable collection of RoutePoint objects representing user-defined waypoints.
         */
        public IEnumerable<RoutePoint> GetUserDefinedWaypoint(string atcRouteElement)
        {
            // Returns raw RoutePoint objects; throws when no user data is loaded.
            return UserData.GetUserDefinedWaypoint(atcRouteElement);
        }

        /**
         * @brief Retrieves navigation points based on an ATC route element.
         *
         * This method fetches navigation points from the `NavData` class.
         *
         * @param atcRouteElement The ATC route element.
         * @return An enumerable collection of RoutePoint objects representing navigation points.
         */
        public IEnumerable<RoutePoint> GetNavPoint(string atcRouteElement)
        {
            return NavData.GetNavPoint(atcRouteElement);
        }

        /**
             * @brief Retrieves SID (Standard Instrument Departure) information.
             *
             * This method fetches SID information from the `NavData` class.
             *
             * @param sid The SID identifier.
             * @param next The next route element.
             * @param dep The departure airport identifier.
             * @param rw The runway identifier.
             * @return An enumerable collection of IPath objects representing SID information.
             */
        public IEnumerable<SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup.IPath> GetSid(string sid, string next, string dep, string rw)
        {
            // Returns the common data's paths unconverted, unlike the explicit
            // IPPS8NavLookupService version.
            return NavData.GetSid(sid, next, dep, rw);
        }

        /**
             * @brief Retrieves STAR (Standard Terminal Arrival Route) information.
             *
             * This method fetches STAR information from the `NavData` class.
             *
             * @param star The STAR identifier.
             * @param prev The previous route element.
             * @param dest The destination airport identifier.
             * @param rw The runway identifier.
             * @return An enumerable collection of IPath objects representing STAR information.
             */
        public IEnumerable<SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup.IPath> GetStar(string star, string prev, string dest, string rw)
        {
            return NavData.GetStar(star, prev, dest, rw);
        }

        /**
             * @brief Retrieves airway information based on an ATC route element.
             *
             * This method fetches airway information from the `NavData` class and converts it
             * into an `Airway` object using `NavLookupConverter`.
             *
             * @param atcRouteElement The ATC route element.
             * @return An Airway object representing the retrieved airway.
             */
        public Airway GetAirway(string atcRouteElement)
        {
            // Whatever the common data returns for an unknown airway is passed straight to the
            // converter.
            return NavLookupConverter.ConvertToAirway(NavData.GetAirway(atcRouteElement));
        }

        /**
             * @brief Retrieves all airways based on an ATC route element.
             *
             * This method wraps the airway returned by `GetAirway` in a list.
             *
             * @param atcRouteElement The ATC route element.
             * @return A list of Airway objects representing the retrieved airways.
             */
        public IEnumerable<Airway> GetAirways(string atcRouteElement)
        {

            // Always a one-element list, even when the single airway lookup finds nothing.
            return new List<Airway> { GetAirway(atcRouteElement) };
        }

        /**
             * @brief Retrieves all airways.
             *
             * This method fetches all airways from the `NavData` class and converts each list
             * of airways using `NavLookupConverter`.
             *
             * @return A dictionary with the keys of the navigation data and lists of IAirway objects as values.
             */
        public Dictionary<string, List<IAirway>> GetAllAirways()
        {
            // Keys are carried over unchanged into the result.
            Dictionary<string, List<Airway>> allAirways = NavData.GetAllAirways();
            Dictionary<string, List<IAirway>> result = new Dictionary<string, List<IAirway>>();

            // Builds a new dictionary so the common data's lists are never handed out directly.
            foreach (string key in allAirways.Keys)
            {
                List<Airway> airways = allAirways[key];
                
                // Add cannot throw on duplicates here because the keys come from one dictionary.
                result.Add(key, NavLookupConverter.ConvertAirways(airways));
            }

            return result;
        }

        /**
         * @brief Retrieves all STARs for a destination airport.
         *
         * This method fetches all STAR information for the destination airport from the `NavData` class
         * and converts it into a dictionary of lists of `IPath` objects.
         *
         * @param destinationAirportIdentifier The identifier of the destination airport.
         * @return A dictionary with the keys of the navigation data and lists of IPath objects as values.
         */
        public Dictionary<string, List<IPath>> GetAllStars(string destinationAirportIdentifier)
        {
            // Builds new converted lists each call; the source keys are unique, so ToDictionary
            // cannot hit duplicate keys.
            return NavData.GetAllStars(destinationAirportIdentifier)
                 .Select(kvp => new KeyValuePair<string, List<IPath>>(kvp.Key, kvp.Value.Select(NavLookupConverter.ConvertStar).ToList()))
                 .ToDictionary(kvp => kvp.Key, kvp => kvp.Value);
        }

        /**
         * @brief Retrieves all SIDs for a departure airport.
         *
         * This method fetches all SID information for the departure airport from the `NavData` class
         * and converts it into a dictionary of lists of `IPath` objects.
         *
         * @param departureAirportIdentifier The identifier of the departure airport.
         * @return A dictionary with the keys of the navigation data and lists of IPath objects as values.
         */
        public Dictionary<string, List<IPath>> GetAllSids(string departureAirportIdentifier)
        {
            // Same conversion as GetAllStars, using the SID converter.
            return NavData.GetAllSids(departureAirportIdentifier)
                 .Select(kvp => new KeyValuePair<string, List<IPath>>(kvp.Key, kvp.Value.Select(NavLookupConverter.ConvertSid).ToList()))
                 .ToDictionary(kvp => kvp.Key, kvp => kvp.Value);
        }

        /** @} */
    }
}
