/*
 * Default locations wrap another MLocation and expose it through ActualLocation. MDefaultLocation
 * forwards validity and complexity to the wrapped location. MDefaultBaseLocation instead derives
 * the global, user, shared and complex flags from a LocationType that each subclass picks, so
 * callers see that type even when it differs from the wrapped location's own flags. Each subclass
 * offers either static factories or a lazily created, lock-guarded Instance.
 */
using System;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    /// <summary>
    /// Holds the real location and answers IsValid and IsComplexLocation from it; subclasses supply
    /// the remaining flags.
    /// </summary>
    public abstract class MDefaultLocation : MLocation
        , IDefaultLocation
    {
        /// <summary>
        /// Set once in the constructor and never replaced, with no null check, so IsValid and
        /// IsComplexLocation need a non-null location here.
        /// </summary>
        private MLocation m_Location;

        protected MDefaultLocation(MLocation location)
        {
            m_Location = location;
        }

        public override bool IsDefaultLocation
        {
            get { return true; }
        }

        public override bool IsComplexLocation
        {
            get { return m_Location.IsComplexLocation; }
        }

        public override bool IsValid
        {
            get { return m_Location.IsValid; }
        }

        /// <summary>
        /// Returns the wrapped object itself, so callers can reach the location whose flags this
        /// wrapper may override.
        /// </summary>
        public ILocation ActualLocation
        {
            get { return m_Location; }
        }
    }

    /// <summary>
    /// Turns one LocationType into flags: global, user, shared and complex are each true only for
    /// their matching value, so at most one of them is true. IsConfigurationLocation is always
    /// false.
    /// </summary>
    public class MDefaultBaseLocation : MDefaultLocation
    {
        #region Properties and Data

        /// <summary>
        /// User, Shared, Global and Sequenced drive IsUserLocation, IsSharedCorporateLocation,
        /// IsGlobalLocation and IsComplexLocation in that order.
        /// </summary>
        protected enum LocationType
        {
            User,
            Shared,
            Global,
            Sequenced
        };

		private LocationType m_LocationType;

        #endregion

        #region Constructors

        protected MDefaultBaseLocation(MLocation location, LocationType locationType)
			: base(location)
        {
            m_LocationType = locationType;
        }

        #endregion

        #region Overridden Methods

        public override bool IsGlobalLocation
        {
            get { return m_LocationType == LocationType.Global; }
        }

        public override bool IsUserLocation
        {
            get { return m_LocationType == LocationType.User; }
        }

        public override bool IsSharedCorporateLocation
        {
            get { return m_LocationType == LocationType.Shared; }
        }

        /// <summary>
        /// Replaces the forwarding in MDefaultLocation: only the Sequenced type counts as complex,
        /// whatever the wrapped location reports.
        /// </summary>
        public override bool IsComplexLocation
        {
            get { return m_LocationType == LocationType.Sequenced; }
        }

        public override bool IsConfigurationLocation
        {
            get { return false; }
        }

        #endregion
    }

    public class MDefaultAircraftLocation : MDefaultBaseLocation
    {
        #region Constructors

        protected MDefaultAircraftLocation(MLocation location)
            : base(location, LocationType.Shared)
        {
        }
        #endregion

        /// <summary>
        /// Does not build an MDefaultAircraftLocation; it returns a plain shared corporate location
        /// for the account, with no default wrapper.
        /// </summary>
        public static MSharedCorporateLocation createDefaultAircraftLocation(global::ASInterfaces.UserInterfaces.IAccount account)
        {
            return new MSharedCorporateLocation(account);
        }
    }

    public class MDefaultAirportLocation : MDefaultBaseLocation
    {
        #region Constructors

        protected MDefaultAirportLocation(MLocation location)
            : base(location, LocationType.Shared)
        {
        }
		#endregion

		/// <summary>
		/// Builds an MNAVLocation from the Location.Derived_Location_types namespace, passing
		/// DateTime.Now and the account; callers receive it as an MSharedCorporateLocation.
		/// </summary>
		public static MSharedCorporateLocation CreateDefaultAirportLocation(global::ASInterfaces.UserInterfaces.IAccount account)
		{
			return new Location.Derived_Location_types.MNAVLocation(DateTime.Now, account);
		}
	}

	public class MDefaultUserAirportLocation : MDefaultBaseLocation
    {
        #region Properties

        private static MDefaultUserAirportLocation s_Instance = null;

        /// <summary>
        /// Creates the single instance on first read. Both the null check and the creation run
        /// inside the lock, so concurrent first calls still share one object, at the cost of
        /// locking on every read.
        /// </summary>
        public static MDefaultUserAirportLocation Instance
        {
            get
            {
                lock (s_InstanceLock)
                {
                    if (s_Instance == null)
                        s_Instance = new MDefaultUserAirportLocation(createDefaultUserAirportLocation());
                }
                return s_Instance;
            }
        }

        protected static MCurrentUserLocation createDefaultUserAirportLocation()
        {
            return new MCurrentUserLocation();
        }

        /// <summary>
        /// Declared below the property but set together with the other static field initializers,
        /// which run before Instance is first read.
        /// </summary>
        private static object s_InstanceLock = new object();

        #endregion

        #region Constructors

        /// <summary>
        /// User type, so IsUserLocation is true; IsValid forwards to the wrapped
        /// MCurrentUserLocation and is therefore true.
        /// </summary>
        protected MDefaultUserAirportLocation(MLocation location)
            : base(location, LocationType.User)
        {
        }
        #endregion
    }
    /// <summary>
    /// Holds singelton member for default user flight location
    /// </summary>
    public class MDefaultFlightLocation : MDefaultBaseLocation
	{
		#region Properties

		private static MDefaultFlightLocation s_Instance = null;

		/// <summary>
		/// Same lazy pattern as MDefaultUserAirportLocation, but with its own instance and lock
		/// object, so the two singletons share no state.
		/// </summary>
		public static MDefaultFlightLocation Instance
		{
			get
			{
				lock (s_InstanceLock)
				{
					if (s_Instance == null)
						s_Instance = new MDefaultFlightLocation(createDefaultFlightLocation());
				}
				return s_Instance;
			}
		}

		protected static MCurrentUserLocation createDefaultFlightLocation()
		{
			return new MCurrentUserLocation();
		}

		private static object s_InstanceLock = new object();

		#endregion

		#region Constructors

		protected MDefaultFlightLocation(MLocation location)
			: base(location, LocationType.User)
		{
		}
		#endregion
	}

	public class MDefaultCompanyRouteLocation : MDefaultBaseLocation
    {
        #region Constructors

        protected MDefaultCompanyRouteLocation(MLocation location)
            : base(location, LocationType.User)
        {
        }

        #endregion

        /// <summary>
        /// Returns an unwrapped shared corporate location for the account; the User type applies
        /// only to objects built through the protected constructor.
        /// </summary>
        public static MLocation CreateDefaultCompanyRouteLocation(global::ASInterfaces.UserInterfaces.IAccount account)
        {
            return new MSharedCorporateLocation(account);
        }

    }

    public class MDefaultStandardRouteLocation : MDefaultBaseLocation
    {
        #region Properties

        private static MDefaultStandardRouteLocation s_Instance = null;

        public static MDefaultStandardRouteLocation Instance
        {
            get
            {
                lock (s_InstanceLock)
                {
                    if (s_Instance == null)
                        s_Instance = new MDefaultStandardRouteLocation(createDefaultStandardRouteLocation());
                }
                return s_Instance;
            }
        }

        protected static MLocation createDefaultStandardRouteLocation()
        {
            return new MGlobalLocation();
        }
        private static object s_InstanceLock = new object();

        #endregion

        #region Constructors

        /// <summary>
        /// Wraps a global location but passes User to the base, so IsGlobalLocation is false and
        /// IsUserLocation true, while IsValid still comes from MGlobalLocation and is true.
        /// </summary>
        protected MDefaultStandardRouteLocation(MLocation location)
            : base(location, LocationType.User)
        {
        }
        #endregion
    }

    public class MDefaultCFMURouteLocation : MDefaultBaseLocation
    {
        #region Properties

        private static MDefaultCFMURouteLocation s_Instance = null;

        public static MDefaultCFMURouteLocation Instance
        {
            get
            {
                lock (s_InstanceLock)
                {
                    if (s_Instance == null)
                        s_Instance = new MDefaultCFMURouteLocation(createDefaultCFMURouteLocation());
                }
                return s_Instance;
            }
        }

        protected static MLocation createDefaultCFMURouteLocation()
        {
            return new MGlobalLocation();
        }
        private static object s_InstanceLock = new object();

        #endregion

        #region Constructors

        /// <summary>
        /// Global type over a global location, so the wrapper's flags agree with the wrapped
        /// object: IsGlobalLocation is true and the other three are false.
        /// </summary>
        protected MDefaultCFMURouteLocation(MLocation location)
            : base(location, LocationType.Global)
        {
        }
        #endregion
    }

    public class MDefaultPPSProgramLocation : MDefaultBaseLocation
    {

        private static MDefaultPPSProgramLocation s_Instance = null;

        /// <summary>
        /// Returns a bare MPPSProgramLocation rather than a wrapper; it is protected, so only this
        /// class and its subclasses can call it.
        /// </summary>
        protected static MLocation CreateDefaultPPSProgramLocation()
        {
            return new MPPSProgramLocation();
        }
        private static object s_InstanceLock = new object();


        #region Constructors

        /// <summary>
        /// Shared type, so a wrapper built here reports IsSharedCorporateLocation true.
        /// </summary>
        protected MDefaultPPSProgramLocation(MLocation location)
            : base(location, LocationType.Shared)
        {
        }
        #endregion
    }

    public class MDefaultQuoteLocation : MDefaultBaseLocation
    {
        #region Properties

        private static MDefaultQuoteLocation s_Instance = null;

        /// <summary>
        /// Lazily creates one quote wrapper around a current-user location, checking and creating
        /// under s_InstanceLock.
        /// </summary>
        public static MDefaultQuoteLocation Instance
        {
            get
            {
                lock (s_InstanceLock)
                {
                    if (s_Instance == null)
                        s_Instance = new MDefaultQuoteLocation(createDefaultLocation());
                }
                return s_Instance;
            }
        }

        protected static MCurrentUserLocation createDefaultLocation()
        {
            return new MCurrentUserLocation();
        }

        private static object s_InstanceLock = new object();

        #endregion

        #region Constructors

        protected MDefaultQuoteLocation(MLocation location)
            : base(location, LocationType.User)
        {
        }
        #endregion
    }

    public class MDefaultCrewLocation : MDefaultBaseLocation
    {
        #region Constructors

        protected MDefaultCrewLocation(MLocation location)
            : base(location, LocationType.Shared)
        {
        }
        #endregion

        /// <summary>
        /// Wraps an aircraft-specific shared location for the sub-folder and account. With the
        /// Shared type, IsSharedCorporateLocation is true, while IsValid and ActualLocation come
        /// from the wrapped object.
        /// </summary>
        public static MDefaultCrewLocation CreateAircraftSpecificLocation(string subFolder, global::ASInterfaces.UserInterfaces.IAccount acc)
        {
            return new MDefaultCrewLocation(new MAircraftSpecificSharedLocation(subFolder,acc));
        }

		/// <summary>
		/// Unlike the aircraft-specific factory, this returns a plain shared corporate location
		/// with no default wrapper.
		/// </summary>
		public static MLocation CreateDefaultCrewLocation(global::ASInterfaces.UserInterfaces.IAccount account)
		{
			return new MSharedCorporateLocation(account);
		}
	}

    public class MDefaultFIRLocation : MDefaultBaseLocation
    {
        #region Constructors

        protected MDefaultFIRLocation(MLocation location)
            : base(location, LocationType.Shared)
        {
        }
        #endregion

        public static MLocation CreateDefaultFIRLocation()
		{
			// Wraps a global location under the Shared type, so IsSharedCorporateLocation is true
			// and IsGlobalLocation false; IsValid comes from MGlobalLocation and is true.
			return new MDefaultFIRLocation(new MGlobalLocation());
		}
	}

	public class MDefaultGISLocation : MDefaultBaseLocation
	{
		#region Constructors

		protected MDefaultGISLocation(MLocation location)
			: base(location, LocationType.Shared)
		{
		}
		#endregion

		public static MLocation CreateDefaultGISLocation()
		{
			// Same shape as the FIR factory: shared flags over a global location, and a new object
			// on every call.
			return new MDefaultGISLocation(new MGlobalLocation());
		}
	}

	public class MDefaultNAVLocation : MDefaultBaseLocation
	{
		#region Constructors

		protected MDefaultNAVLocation(MLocation location)
			: base(location, LocationType.Global)
		{
		}
		#endregion

		public static MLocation CreateDefaultNAVLocation()
		{
			// Global type over a global location, built fresh on each call rather than cached.
			return new MDefaultNAVLocation(new MGlobalLocation());
		}
	}

	public class MDefaultSettingsLocation : MDefaultBaseLocation
	{
		#region Properties

		private static MDefaultSettingsLocation s_Instance = null;

		public static MDefaultSettingsLocation Instance
		{
			get
			{
				lock (s_InstanceLock)
				{
					if (s_Instance == null)
						s_Instance = new MDefaultSettingsLocation(createDefaultSettingsLocation());
				}
				return s_Instance;
			}
		}

		/// <summary>
		/// Returns a sequenced location whose collection initializer adds one current-user
		/// location; that syntax requires MSequencedLocation to be enumerable and to have an Add
		/// method.
		/// </summary>
		protected static MSequencedLocation createDefaultSettingsLocation()
		{
			return new MSequencedLocation() 
				{
					new MCurrentUserLocation(), 
				}; 
		}

		private static object s_InstanceLock = new object();

		#endregion

		#region Constructors

		/// <summary>
		/// User type, so IsComplexLocation reports false even though the wrapped location is
		/// sequenced; ActualLocation still returns the MSequencedLocation.
		/// </summary>
		protected MDefaultSettingsLocation(MLocation location)
			: base(location, LocationType.User)
		{
		}
		#endregion
	}
}
