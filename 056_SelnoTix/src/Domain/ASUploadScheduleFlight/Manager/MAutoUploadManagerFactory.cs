/*
 * Supplies the manager objects used during automatic upload of scheduled flights, each built from
 * the owning repository through that manager class's CreateManagerInstance method. Every Create
 * method takes the general IManagersRepository but casts it to IUserSpecificManagersRepository, so
 * the owner must be user specific. Instance hands out one lazily created factory object.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Managers;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.ManagerFactory;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Manager
{
    /// <summary>
    /// Each member below is declared new, hiding rather than overriding the base member, so it runs
    /// only when called through a reference typed as MAutoUploadManagerFactory; a call through an
    /// MManagerFactory reference binds to the base version.
    /// </summary>
    public class MAutoUploadManagerFactory : MManagerFactory
    {
        public new IMAircraftManager CreateAircraftManager(IManagersRepository owner)
        {
            // The explicit cast throws InvalidCastException when owner is not an
            // IUserSpecificManagersRepository, and the same holds for every Create method in this
            // class.
            return MAircraftManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new ICrewManager CreateCrewManager(IManagersRepository owner)
        {
            return MCrewManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMRouteManager CreateRouteManager(IManagersRepository owner)
        {
            return MRouteManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMStandardAlternateManager CreateStandardAlternateManager(IManagersRepository owner)
        {
            return MStandardAlternateManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMATCRemarksManager CreateATCRemarksManager(IManagersRepository owner)
        {
            return MATCRemarksManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMATCCallsignManager CreateATCCallsignManager(IManagersRepository owner)
        {
            return MATCCallsignManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IIMStandardFuelPolciyManager CreateFuelPolicyManager(IManagersRepository owner)
        {
            return MStandardFuelpolicyManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMFlightDefaultAircraftConfigurationManager CreateFlightDefaultAircraftConfigurationManager(
            IManagersRepository owner)
        {
            // Unlike the other managers built here, this one is also given PPSCalcUploadType.USER
            // as its upload type.
            return MFlightDefaultAircraftConfigurationManager.CreateManagerInstance((IUserSpecificManagersRepository)owner, PPSCalcUploadType.USER);
        }

        public new IMEnRouteAlternateManager CreateEnRouteAlternateManager(IManagersRepository owner)
        {
            return MEnRouteAlternateManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMTaxiManager CreateTaxiManager(IManagersRepository owner)
        {
            return MTaxiManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMFuelRulesManager CreateFuelRulesManager(IManagersRepository owner)
        {
            return MFuelRulesManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        /// <summary>
        /// Only the repository is passed here, and MEmailManager is a different type from the
        /// MSendEmailManager that the flight source holds.
        /// </summary>
        public new IMEmailManager CreateEmailManager(IManagersRepository owner)
        {
            return MEmailManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMAdditionalProcedureDistancesManager CreateAdditionalProcedureDistancesManager(
            IManagersRepository owner)
        {
            return MAdditionalProcedureDistancesManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMRunwaySelectionManager CreateRunwaySelectionManager(IManagersRepository owner)
        {
            return MRunwaySelectionManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMSIDSTARAvailabilityManager CreateSIDSTARAvailabilityManager(IManagersRepository owner)
        {
            return MSIDSTARAvailabilityManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public new IMIndexManager CreateIndexManager(IManagersRepository owner)
        {
            return MIndexManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        /// <summary>
        /// The factory is returned as IManagerFactory, so which Create methods a caller reaches
        /// depends on how that interface maps onto this class, given that the members here hide
        /// rather than override.
        /// </summary>
        public static new IManagerFactory Instance
        {
            get
            {
                // The object is created on first read and reused afterwards, and when s_Instance
                // is already set, that object is returned as is, whatever its type.
                if (s_Instance == null)
                {
                    s_Instance = new MAutoUploadManagerFactory();
                }
                return s_Instance;
            }
        }
    }
}
