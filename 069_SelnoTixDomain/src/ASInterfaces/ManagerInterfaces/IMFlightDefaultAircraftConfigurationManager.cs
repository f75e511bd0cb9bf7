/*
 * Loads the default aircraft configurations for a flight and picks one of them. From that
 * configuration it reads the standard cruise profile, cargo, payload, passenger count, masses and
 * route to destination. Most getters take both the flight specification and the configuration, and
 * cargo, payload and the masses come back as ASMass. Recalculate returns a string.
 */
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMFlightDefaultAircraftConfigurationManager : IUserSpecificManager
    {
        IEnumerable<IEDefaultAircraftConfiguration> LoadDefaultAircraftConfigurations(IEFlightSpecification flightSpec);

        IEDefaultAircraftConfiguration GetDefaultAircraftConfiguration(IEFlightSpecification iFlightSpec);

        IEAircraftCruiseProfile GetStandardCruiseProfile(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration);

        /// <summary>
        /// The configuration holds StandardCargo and StandardPayload as nullable doubles, so this
        /// getter and GetStandardPayload can meet a configuration with no value set.
        /// </summary>
        ASMass GetStandardCargo(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration);

        ASMass GetStandardPayload(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration);

        /// <summary>
        /// The only getter that takes no flight specification; it returns the passenger count as an
        /// int.
        /// </summary>
        int GetStandardPax(IEDefaultAircraftConfiguration iStandardACConfiguration);

        ASMass GetStandardMTOM(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration);

        ASMass GetStandardMLM(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration);

        string GetStandardRouteToDestination(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration);


        string Recalculate(IEFlightSpecification iFlightSpec);
    }
}
