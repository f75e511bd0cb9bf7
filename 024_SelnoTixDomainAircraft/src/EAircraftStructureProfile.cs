/*
 * Holds an aircraft's structural configuration: basic mass, dry arm, structure specification,
 * weight and name parameters, and the fuel, passenger and cargo loading strategies that apply. All
 * of these are plain read-write properties with no validation.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft
{
    public class EAircraftStructureProfile : EAircraftProfile, IEAircraftConfiguration
    {
        private Measurement<IUnit> dryArm;
        private EStructureSpecification structureSpecification;
        private ASMass basicMass;
        private IMassUnit weightUnit;
        private IEWeightParameters weightParameters;
        private IENameParameters nameParameters;
        private FuelStrategyType fuelStrategy;
        private PaxLoadStrategyType paxLoadStrategy;
        private CargoStrategyType cargoStrategy;

        
        public ASMass BasicMass { get => basicMass; set => basicMass = value; }

        public EStructureSpecification StructureSpecification { get => structureSpecification; set => structureSpecification = value; }
        public IEWeightParameters WeightParameters { get => weightParameters; set => weightParameters = value; }
        public IENameParameters NameParameters { get => nameParameters; set => nameParameters = value; }
        public Measurement<IUnit> DryArm { get => dryArm; set => dryArm = value; }
        public CargoStrategyType CargoStrategy { get => cargoStrategy; set => cargoStrategy = value; }
        public FuelStrategyType FuelStrategy { get => fuelStrategy; set => fuelStrategy = value; }
        public PaxLoadStrategyType PaxLoadStrategy { get => paxLoadStrategy; set => paxLoadStrategy = value; }

        #region Constructors

        /// <summary>
        /// Creates an empty structure specification so that the property is non-null by default,
        /// and fixes the internal weight unit to pounds; mass, arm and parameter objects remain
        /// unset until assigned.
        /// </summary>
        public EAircraftStructureProfile() : base()
        {
            structureSpecification = new EStructureSpecification();
            weightUnit = new Pound();
        }

        #endregion

        public string Remark18 { get; set; }
    }
}
