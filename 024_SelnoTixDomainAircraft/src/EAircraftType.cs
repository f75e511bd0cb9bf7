using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

using ASLength = SelnoTix.Utility.ASUnits.Length.ASLength;
using ASFlightLevel = SelnoTix.Utility.ASUnits.Pressure.ASFlightLevel;
using IMassUnit = SelnoTix.Utility.ASUnits.ASMass.IMassUnit;
using ASTime = SelnoTix.Utility.ASUnits.Time.ASTime;
using Feet = SelnoTix.Utility.ASUnits.Length.Feet;
using Minute = SelnoTix.Utility.ASUnits.Time.Minute;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Binary serialization needs every referenced type, such as profile lists and masses, to be
    /// serializable too.
    /// </summary>
    [System.Serializable]
    public class EAircraftType : IEAircraftType
    {
        #region Fields

        private ASFlightLevel maxFlightLevel;
        #endregion

        #region Constructor
        /// <summary>
        /// Profile lists, the envelope and the limit masses are always created here. EngineList,
        /// WeightUnit, TaxiBurnRatePerMin and CompanyFuel stay null until assigned.
        /// </summary>
        public EAircraftType()
        {
            this.ConfigurationList = new EAircraftStructureProfileList();
            this.ClimbProfileList = new EAircraftClimbProfileList();
            this.CruiseProfileList = new EAircraftCruiseProfileList();
            this.DescendProfileList = new EAircraftDescendProfileList();
            this.HoldingProfileList = new EAircraftHoldingProfileList();

            this.Envelope = new EAircraftEnvelope();

            this.MaxZeroFuelMass = ASMass.Create();
            this.MaxRampMass = ASMass.Create();
            this.MaxTakeOffMass = ASMass.Create();
            this.EmptyWetMass = ASMass.Create();
            this.MaxLandingMass = ASMass.Create();

            // Set as required to delay any need for building units from strings elsewhere by doing it here.

            this.MinRunwayLength = ASLength.Create(new Feet(), 0.0);
        }
        #endregion
        #region Methods

        public ASMass TaxiBurnRatePerMin
        {
            get; set;
        }

        /// <summary>
        /// Fuel is the burn rate per minute times the taxi time in minutes. For example, 10 kg/min
        /// over a 15 min taxi gives 150 kg. TaxiBurnRatePerMin must be set first.
        /// </summary>
        public ASMass CalculateTaxiFuel(ASTime taxiTime)
        {
            return (this.TaxiBurnRatePerMin * taxiTime.In<Minute>());
        }


        /// <summary>
        /// Model of the Aircraft e.g Boeing 470
        /// </summary>
        public string Model
        {
            get;
            set;
        }

        /// <summary>
        /// ICAO-Type i.e B770
        /// </summary>
        public string ICAOId
        {
            get;
            set;
        }

        /// <summary>
        /// Concatenates and return properties Model and ICAOId of type Aircraft
        /// </summary>
        public string ModelAndICAO
        {
            get
            {
                var modelAndICAO = string.Empty;

                // Both parts are required, or the result is empty. For example, Model "M1" with
                // ICAOId "T1" gives "M1 (T1)".
                if (!string.IsNullOrEmpty(Model) && !string.IsNullOrEmpty(ICAOId))
                    modelAndICAO = string.Format("{0} ({1})",Model,ICAOId);

                return modelAndICAO;
            }
        }

        public ASMass EmptyWetMass
        {
            get; set;
        }

        /// <summary>
        /// MaximumZeroFuelMass of type Aircraft aircraft. This includes basic structure weighht (Empty Weight) 
        /// And Must-Carry
        /// </summary>
        public ASMass MaxZeroFuelMass
        {
            get;
            set;
        }


        /// <summary>
        /// MaximumRampMass of type Aircraft aircraft
        /// </summary>
        public ASMass MaxRampMass
        {
            get;
            set;
        }

        /// <summary>
        /// MaximumTakeOffMass of type Aircraft aircraft
        /// </summary>
        public ASMass MaxTakeOffMass
        {
            get;
            set;
        }

        /// <summary>
        /// MaximumLandingMass of type Aircraft aircraft
        /// </summary>
        public ASMass MaxLandingMass
        {
            get;
            set;
        }

        /// <summary>
        /// Aircraft envelope information.
        /// </summary>
        public IEAircraftEnvelope Envelope
        {
            get;
            set;
        }

        /// <summary>
        /// Engine list or type
        /// </summary>
        public List<EEngine> EngineList
        {
            get;
            set;
        }

        public EAircraftStructureProfileList ConfigurationList
        {
            get;
            set;
        }
        /// <summary>
        /// A collection of climb profile information for the aircraft
        /// </summary>
        public EAircraftClimbProfileList ClimbProfileList
        {
            get;
            set;
        }

        /// <summary>
        /// Performance data for the aircraft in all configurations.
        /// </summary>
        public EAircraftCruiseProfileList CruiseProfileList
        {
            get;
            set;
        }

        /// <summary>
        /// The aircraft engine name. LM2500, CFM56 etc
        /// </summary>
        public string EngineName
        {
            get;
            set;
        }

        /// <summary>
        /// All known holding profiles in all configurations.
        /// </summary>
        public EAircraftHoldingProfileList HoldingProfileList
        {
            get;
            set;
        }

        /// <summary>
        /// A colleciton of all known descend profiles in all configurations.
        /// </summary>
        public EAircraftDescendProfileList DescendProfileList
        {
            get;
            set;
        }

        /// <summary>
        /// MaximumFlightLevel of type Aircraft aircraft
        /// </summary>
        public ASFlightLevel MaxFlightLevel
        {
            get
            {
                // When a default cruise profile exists, its weight limits decide the level and the
                // stored value is ignored. The setter then has no visible effect.
                if (this.CruiseProfileList.ContainsDefault())
                {
                    return this.CruiseProfileList.GetDefault().WeightLimits.GetTheoreticalMaxFlightLevel();
                }
                else
                {
                    return this.maxFlightLevel;
                }
            }
            set
            {
                this.maxFlightLevel = value;
            }
        }

        /// <summary>
        /// The unit that the mass number are meassured in for this aircraft.
        /// </summary>
        public IMassUnit WeightUnit
        {
            get;
            set;
        }

        public ASLength MinRunwayLength
        {
            get;
            set;
        }

        /// <summary>
        /// Companyfuel airplane is demanded to be above when landing.
        /// </summary>
        public ASMass CompanyFuel { get; set; }

        /// <summary>
        /// Envelope must not be null. The constructor creates one, but the setter accepts any
        /// value.
        /// </summary>
        public bool HasEnvelope => Envelope.IsEnvelopeValid;

        public AircraftHoldingRules HoldingRule { get; set; }

        public AircraftFuelType FuelType { get; set; }

        public double OxygenPaxHours { get; set; }

        public short MinOAT { get; set; }
        public short LimitOAT { get; set; }
        #endregion
    }
}
