/*
 * Exposes the manager registry of one user. Besides the register, check and resolve calls it
 * inherits, it offers the user, that user's settings and one typed property for each specialised
 * manager, from crew and aircraft to fuel, runway, email and index. An instance is what
 * UserInstance on the generic repository returns for a given user.
 */
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository
{
    public interface IUserSpecificManagersRepository : IManagersRepository
    {
        IUserSettings UserSettings { get; }
        /// <summary>
        /// Crew lookups go through this manager's GetRepository, which takes a location.
        /// </summary>
        ICrewManager CrewManager { get; }
        /// <summary>
        /// The user this repository was obtained for.
        /// </summary>
        IUser User { get; }
        IMStandardAlternateManager StandardAlternateManager { get; }       
        IMSIDSTARAvailabilityManager SIDSTARAvailabilityManager{ get; }
        IMStandardViaNotViaManager ViaNotViaManager { get; }
        IMAdditionalProcedureDistancesManager AdditionalProcedureDistancesManager { get; }
        IMRouteManager RouteManager { get; }
        IMAircraftManager AircraftManager { get; }
        IMFlightDefaultAircraftConfigurationManager FlightDefaultAircraftConfigurationManager { get; }
        IMATCRemarksManager ATCRemarksManager { get; }
        IMATCCallsignManager ATCCallsignManager { get; }
        IMTaxiManager TaxiManager { get; }
        /// <summary>
        /// Its GetRepository takes a location and returns the standard fuel policy repository.
        /// </summary>
        IIMStandardFuelPolciyManager StandardFuelPolicyManager { get; }
        IMFuelRulesManager FuelRulesManager { get; }
        /// <summary>
        /// Lists extra airport information, finds it by ICAO code, or recalculates it from a flight
        /// specification.
        /// </summary>
        IMAdditionalAirportInformationManager AdditionalAirportInformationManager { get; }
        IMMelManager MelManager { get; }
        /// <summary>
        /// Returns aircraft RAIM settings for a flight specification.
        /// </summary>
        IMRaimSettingsManager RaimSettingsManager { get; }
        IMFlightAgendaManager FlightAgendaManager { get; }
        IMEnRouteAlternateManager EnRouteAlternateManager { get; }
        IMEmailManager EmailManager { get; }
        IMFuelPriceManager FuelPriceManager { get; }
        /// <summary>
        /// Its only call recalculates from a flight specification.
        /// </summary>
        IMFuelStatisticsManager FuelStatisticsManager { get; }
        IMRunwaySelectionManager RunwaySelectionManager { get; }
        IMIndexManager IndexManager { get; }

    }
}
