/*
 * Supplies this application's manager objects on top of MManagerFactory. The constructor registers
 * StandardAircraftResolver as the IAircraftResolver in the shared ASServiceLocator container. The
 * Instance property hides the base one and lazily creates this subclass, so callers of it get
 * these overrides. Nearly every Create method takes an IManagersRepository, casts it to
 * IUserSpecificManagersRepository and returns the result of the matching manager type's static
 * CreateManagerInstance. CreateMGISManager is the exception: it is static and passes the owner
 * through without a cast.
 */
using SelnoTix.ASGeography.Mediator;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.AircraftResolvers;
using SelnoTix.Domain.ASInterfaces.DependencyInjection;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRWAnalysis.Manager;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.ManagerFactory;

using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Mediator.Managers;

using ASFlightAgenda.Mediator;
using ASInterfaces.ManagerInterfaces;
using Unity;


namespace FlightPlanningSystem
{
    /// <summary>
    /// Holds no fields of its own; each method builds and returns a new manager from the owner it
    /// is given.
    /// </summary>
    public class FlightPlanningSystemManagerFactory : MManagerFactory
    {
        public FlightPlanningSystemManagerFactory()
        {
            // Registration happens in the constructor, so it takes effect when the first factory
            // is built, whether through Instance or directly.
            Unity.UnityContainerExtensions.RegisterType<IAircraftResolver, StandardAircraftResolver>(ASServiceLocator.Services);
        }

        /// <summary>
        /// Hides the base property with new, so the subclass is produced only when Instance is
        /// reached through this type.
        /// </summary>
        public static new MManagerFactory Instance
        {
            get
            {
                // Not locked, so two threads reaching this check together can each construct a
                // factory and each run the registration.
                if (s_Instance == null)
                {
                    s_Instance = new FlightPlanningSystemManagerFactory();
                }
                return s_Instance;
            }
        }

          /// <summary>
          /// The explicit cast throws InvalidCastException when owner does not implement
          /// IUserSpecificManagersRepository; the same holds for every Create method below except
          /// CreateMGISManager.
          /// </summary>
          public IMAircraftManager CreateAircraftManager(IManagersRepository owner)
        {
            return MAircraftManager.CreateManagerInstance((IUserSpecificManagersRepository)owner); 
           
        }
    

		/// <summary>
		/// Besides the owner, this manager is given the PPS8 upload type, fixing which calculation
		/// upload it is built for.
		/// </summary>
		public IMFlightDefaultAircraftConfigurationManager CreateFlightDefaultAircraftConfigurationManager(IManagersRepository owner)
        {
            return MFlightDefaultAircraftConfigurationManager.CreateManagerInstance(
                (IUserSpecificManagersRepository)owner, SelnoTix.Domain.ASFlight.FlightCalculation.PPSCalcUploadType.PPS8);
        }

        public ICrewManager CreateCrewManager(IManagersRepository owner)
        {
            return MCrewManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

		public IMRouteManager CreateRouteManager(IManagersRepository owner)
        {
            return MRouteManager.CreateManagerInstance((IUserSpecificManagersRepository) owner);
        }

        public IMStandardAlternateManager CreateStandardAlternateManager(IManagersRepository owner)
        {
            return MStandardAlternateManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMSIDSTARAvailabilityManager CreateSIDSTARAvailabilityManager(IManagersRepository owner)
        {
            return MSIDSTARAvailabilityManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMStandardViaNotViaManager CreateViaNotViaManager(IManagersRepository owner)
        {
            return MStandardViaNotViaManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMATCRemarksManager CreateATCRemarksManager(IManagersRepository owner)
        {
            return MATCRemarksManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMATCCallsignManager CreateATCCallsignManager(IManagersRepository owner)
        {
            return MATCCallsignManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMTaxiManager CreateTaxiManager(IManagersRepository owner)
        {
            return MTaxiManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMFuelRulesManager CreateFuelRulesManager(IManagersRepository owner)
        {
            return MFuelRulesManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

		/// <summary>
		/// Note the return type name IIMStandardFuelPolciyManager and the implementation
		/// MStandardFuelpolicyManager, spelled as they stand.
		/// </summary>
		public IIMStandardFuelPolciyManager CreateFuelPolicyManager(IManagersRepository owner)
        {
            return MStandardFuelpolicyManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }
        
        /// <summary>
        /// The flight agenda manager comes from the ASFlightAgenda.Mediator namespace rather than
        /// the SelnoTix domain namespaces.
        /// </summary>
        public IMFlightAgendaManager CreateFlightAgendaManager(IManagersRepository owner)
        {
            return MFlightAgendaManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMRWAnalysisManager CreateRunwayAnalysisManager(IManagersRepository owner)
        {
            return MRWAnalysisManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMRaimSettingsManager CreateRaimSettingsManager(IManagersRepository owner)
        {
            return MRaimSettingsManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMMelManager CreateMelManager(IManagersRepository owner)
        {
            return MMelManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }
        public IMFuelStatisticsManager CreateFuelStatisticsManager(IManagersRepository owner)
        {
            return MFuelStatisticsManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMFuelPriceManager CreateFuelPriceManager(IManagersRepository owner)
        {
            return MFuelPriceManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMIndexManager CreateIndexManager(IManagersRepository owner)
        {
            return MIndexManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMRunwaySelectionManager CreateRunwaySelectionManager(IManagersRepository owner)
        {
            return MRunwaySelectionManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        /// <summary>
        /// Static and marked new, so it hides a base member of the same name, and the owner goes to
        /// MGISManager without being cast to the user-specific interface.
        /// </summary>
        public new static IMGISManager CreateMGISManager(IManagersRepository owner)
        {
            return MGISManager.CreateManagerInstance(owner);
        }

        /// <summary>
        /// Like the other instance methods, it is reachable only through a
        /// FlightPlanningSystemManagerFactory reference, not through an MManagerFactory one.
        /// </summary>
        public IMEnRouteAlternateManager CreateEnRouteAlternateManager(IManagersRepository owner)
        {
            return MEnRouteAlternateManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMAdditionalProcedureDistancesManager CreateAdditionalProcedureDistancesManager(IManagersRepository owner)
        {
            return MAdditionalProcedureDistancesManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public IMEmailManager CreateEmailManager(IManagersRepository owner)
        {
            return MEmailManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }
	}
}
