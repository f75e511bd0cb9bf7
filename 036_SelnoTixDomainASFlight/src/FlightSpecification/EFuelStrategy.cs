/*
 * Base class for the ways of setting an aircraft's fuel load from a flight specification.
 * Subclasses implement RecalculateFuel using the protected accessors, which follow the
 * specification to its aircraft state, structure and current configuration. The static factory
 * picks a subclass by its Name.
 */
using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public abstract class EFuelStrategy   
    {
        private EFlightSpecification flightSpec;

        public abstract bool RecalculateFuel();

        public string Name { get; set; }
        public EFlightSpecification FlightSpec => flightSpec; 

        /// <summary>
        /// Instances built this way have no specification, so any protected accessor throws. The
        /// factory uses such instances only to read their Name.
        /// </summary>
        public EFuelStrategy()
        {
        }

        public EFuelStrategy(EFlightSpecification flightSpec)
        {
            this.flightSpec = flightSpec;
        }

        /// <summary>
        /// Matches the name with an exact, case-sensitive comparison against each subclass's Name,
        /// checked in a fixed order. A null or unknown name throws a Critical ASFlightException
        /// that wraps an ArgumentException.
        /// </summary>
        public static EFuelStrategy CreateStrategyFromName(string name, EFlightSpecification flightSpec)
        {
            if (name == new EManualFuelStrategy().Name)
            {
                return new EManualFuelStrategy(flightSpec);
            }

            if (name == new EMaxFuelStrategy().Name)
            {
                return new EMaxFuelStrategy(flightSpec);
            }

            if (name == new EMinimumRequiredFuelStrategy().Name)
            {
                return new EMinimumRequiredFuelStrategy(flightSpec);
            }

            if (name == new ENoOpFuelStrategy().Name)
            {
                return new ENoOpFuelStrategy(flightSpec);
            }
           
            throw new ASFlightException(new ArgumentException(string.Format("No fuel strategy with the name: {0} is defined", name)), 
                                                                 SeverityLevel.Critical);
        }

        /// <summary>
        /// Empties every tank in the structure's tank list using the Normal empty type.
        /// </summary>
        protected void emptyTanks()
        {
            aircraftStructure.FuelTankList.emptyTanks(TankEmptyType.Normal);
        }

        /// <summary>
        /// Throws NullReferenceException when the specification or its state is null. Throws a
        /// general Exception when the state is not an EAircraftState.
        /// </summary>
        protected EAircraftState aircraftState
        {
            get
            {
                if (flightSpec == null || flightSpec.AircraftState == null)
                {
                    throw new NullReferenceException();
                }
                if (flightSpec.AircraftState is EAircraftState)
                {
                    return flightSpec.AircraftState as EAircraftState;
                }
                throw new Exception("Illegal Aircraft State type");
            }
        }

        /// <summary>
        /// The `as` cast yields null when the state's Structure is not an EStructure.
        /// </summary>
        protected EStructure aircraftStructure
        {
            get
            {
                EStructure acStructure = aircraftState.Structure as EStructure;
                return acStructure;
            }
        }

        protected EAircraftStructureProfile aircraftStateCurrentConfiguration
        {
            get
            {
                EAircraftStructureProfile conf = aircraftState.CurrentConfiguration as EAircraftStructureProfile;
                return conf;
            }
        }
    }
}
