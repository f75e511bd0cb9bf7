/*
 * Holds the loading state of one aircraft: the chosen structure configuration, the climb, cruise,
 * alternate cruise and descend profiles, and an EStructure built from the configuration that
 * carries fuel, cargo, passengers and crew. Setting a configuration builds or rebuilds the
 * structure and carries the previous load over, while each profile setter accepts only profiles
 * that the aircraft type lists. The weight and balance calculations (total weight, moment, centre
 * of gravity, min and max arm, envelope check) combine the structure with the configuration's
 * basic mass and throw while no structure exists. CreateNewAircraftState copies a state tank by
 * tank and compartment by compartment, and the basic operating and specific fuel clones start from
 * such a copy before emptying or refilling it. The transaction controller is pushed down to the
 * structure and configuration each time a non-null one is set.
 */
using SelnoTix.Domain.Aircraft.Ressources;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Utilities.ASDesignPatterns;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using YAXLib;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Besides the aircraft state contract, the class takes part in property transactions: setters
    /// open an ASPropertyAutoTransaction on it, and its PropertyChanged delegate is handed out
    /// through GetPropertyEventHandler.
    /// </summary>
    public class EAircraftState : INotifyPropertyTransactionEnabledObject, IEAircraftState
    {

        // Transaction control
        private ITransactionController m_subject;

        // Aircraft which state is bound to
        private EAircraft aircraft;

        // Configuration and loading
        private EAircraftStructureProfile m_currentConfiguration;
        private IEAircraftClimbProfile m_currentClimbProfile;
        private IEAircraftCruiseProfile m_currentCruiseProfile;
        /// <summary>
        /// Neither initialiseDefaultValues nor CreateNewAircraftState assigns this field, so it
        /// stays null until CurrentAlternateCruiseProfile is set directly.
        /// </summary>
        private IEAircraftCruiseProfile m_currentAlternateCruiseProfile;
        private IEAircraftDescendProfile m_currentDescendProfile;


        /// <summary>
        /// Created only by the CurrentConfiguration setter; while it is null,
        /// isStructureInitialized returns false and every calculation method throws.
        /// </summary>
        private EStructure m_Structure;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// With no aircraft, initialiseDefaultValues only installs a no-op controller and nulls the
        /// configuration and profiles, so the structure stays null and the calculation methods
        /// throw.
        /// </summary>
        public EAircraftState()
        {
            initialiseDefaultValues();
        }
        /// <summary>
        /// A null aircraft is rejected before any state is set, so aircraftType can be dereferenced
        /// safely in the default initialisation that follows.
        /// </summary>
        public EAircraftState(EAircraft eAircraft)
        {
            if (eAircraft == null)
                throw new ASAircraftException(SeverityLevel.Critical, StringRessource.ERR_AIRCRAFT_NULL, new ArgumentException(), this);

            aircraft = eAircraft;
            initialiseDefaultValues();

        }

        /// <summary>
        /// Picks the default configuration and default profiles of the aircraft type through the
        /// public setters, so each default still passes the setters' membership checks and runs
        /// inside a property transaction.
        /// </summary>
        protected virtual void initialiseDefaultValues()
        {
            // Must come before the configuration is set: the CurrentConfiguration setter copies
            // this controller onto the new structure. At this point the structure and
            // configuration are still null, so the propagation inside the TransactionController
            // setter reaches nothing.
            this.TransactionController = new NoOpTransactionController();
            // Without an aircraft there is no type to take defaults from; everything except the
            // controller stays null.
            if (this.aircraft == null)
            {
                m_currentConfiguration = null;
                m_currentClimbProfile = null;
                m_currentCruiseProfile = null;
                m_currentDescendProfile = null;
                return;
            }

            // Specify configuration and profiles
            if (aircraftType == null)
                return;

            // Each list is used only when present and non-empty; an empty configuration list
            // leaves the configuration, and therefore the structure, null.
            if (aircraftType.ConfigurationList != null && aircraftType.ConfigurationList.Count() > 0)
            {
                CurrentConfiguration = aircraftType.ConfigurationList.GetDefault();
                (CurrentConfiguration as EAircraftStructureProfile).TransactionController = this.TransactionController;

            }
            if (aircraftType.ClimbProfileList != null && aircraftType.ClimbProfileList.Count() > 0)
            {
                CurrentClimbProfile = aircraftType.ClimbProfileList.GetDefault();
            }
            if (aircraftType.CruiseProfileList != null && aircraftType.CruiseProfileList.Count() > 0)
            {
                CurrentCruiseProfile = aircraftType.CruiseProfileList.GetDefault();
            }
            if (aircraftType.DescendProfileList != null && aircraftType.DescendProfileList.Count() > 0)
            {
                CurrentDescendProfile = aircraftType.DescendProfileList.GetDefault();
            }
        }
        /// <summary>
        /// The protected setter ignores any value that is not an EAircraft or that equals the
        /// current aircraft, without throwing.
        /// </summary>
        public IEAircraft Aircraft
        {
            get { return aircraft; }
            // Allowing users to switch aircraft add unecessary code overhead and complexity and risk!
            protected set
            {
                if (aircraft != value && value is EAircraft)
                {
                    this.aircraft = value as EAircraft;
                }
            }
        }
        /// <summary>
        /// Returns 0.0 when no configuration is set; otherwise the configuration's dry arm base
        /// value, converted to an index value when the envelope asks for indexing. DryEmptyArm
        /// returns the same base value without that conversion.
        /// </summary>
        public double DryArm
        {
            get
            {
                if (CurrentConfiguration == null)
                    return 0.0;

                double value = CurrentConfiguration.DryArm.BaseValue;
                var envelope = aircraftType.Envelope;

                if (envelope.ShouldIndexValue())
                    value = envelope.ConvertToIndexedValue(value);

                return value;
            }
        }
        /// <summary>
        /// On the first assignment a new structure is created with empty loads; later assignments
        /// build a fresh structure for the new configuration and move the old load across as
        /// totals, not per compartment.
        /// </summary>
        public IEAircraftConfiguration CurrentConfiguration
        {
            get
            {
                return m_currentConfiguration;
            }
            set
            {
                /*
                 * When setting a new configuration, we should also establish a new structure
                 * designated with each structural item that belongs to the configuration.
                 */

                if (value == null)
                    throw new ArgumentNullException("Current configuration cannot be null for an aircraft state!");


                // The value must be one of the aircraft type's configurations, or a constraint
                // exception is thrown before any field changes.
                if (!aircraftType.ConfigurationList.Contains(value))
                    throw new ASAircraftConstraintException(SeverityLevel.Critical, StringRessource.ERR_NOT_VALID_CONFIGURATION, new ArgumentException(), this);

                // Commit is only reached inside the two branches below; if neither branch runs,
                // the transaction is disposed without committing.
                using (var PropertyTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "CurrentConfiguration"))
                {
                    if (m_currentConfiguration == null)
                    {
                        // The structure is built before m_currentConfiguration is assigned, and it
                        // receives the state's current controller straight away.
                        this.m_Structure = new EStructure(this, value as EAircraftStructureProfile);
                        this.m_Structure.TransactionController = TransactionController;
                        this.m_currentConfiguration = value as EAircraftStructureProfile;
                        PropertyTransaction.Commit();
                    }
                    else if (this.Aircraft != null)
                    {
                        // The old structure is kept only long enough to read its totals; after
                        // this block nothing refers to it.
                        EStructure oldStructure = this.m_Structure;
                        this.m_Structure = new EStructure(this, value as EAircraftStructureProfile);
                        this.m_Structure.TransactionController = TransactionController;
                        this.m_currentConfiguration = value as EAircraftStructureProfile;

                        // Fuel moves as one total weight that the new tank list distributes
                        // itself, e.g. 300 kg and 200 kg in two old tanks become AddFuel(500 kg)
                        // on the new list.
                        Structure.FuelTankList.AddFuel(oldStructure.FuelTankList.TotalFuelWeight());

                        // Cargo and luggage totals move only when the old structure had cargo
                        // compartments; they are added as separate cargo and luggage weights.
                        if (((oldStructure.CargoCompartmentList as ECargoCompartmentList)).Count() > 0)
                        {
                            Structure.CargoCompartmentList.AddWeight(oldStructure.CargoCompartmentList.TotalCargoWeight(), Domain.ASInterfaces.EntityInterfaces.CargoType.Cargo);
                            Structure.CargoCompartmentList.AddWeight(oldStructure.CargoCompartmentList.TotalLuggageWeight(), CargoType.Luggage);
                        }

                        // The standard luggage setting is copied before passengers are set, so the
                        // new list applies the old preference while the passengers are added.
                        if (((oldStructure.PaxCompartmentList as EPaxCompartmentList)).Count() > 0)
                        {
                            // Set the standard luggage preference
                            Structure.PaxCompartmentList.StandardLuggageEnabled = oldStructure.PaxCompartmentList.StandardLuggageEnabled;

                            // A standard load is copied as four counts (male, female, child,
                            // infant); any other load type is copied as a single adult count.
                            if (oldStructure.PaxCompartmentList.PaxCompartmentLoadType == PaxLoadType.Standard)
                            {
                                PaxTypes paxType = PaxTypes.Male;
                                Structure.PaxCompartmentList.SetPax(oldStructure.PaxCompartmentList.TotalNumberOf(paxType), paxType, false);

                                paxType = PaxTypes.Female;
                                Structure.PaxCompartmentList.SetPax(oldStructure.PaxCompartmentList.TotalNumberOf(paxType), paxType, false);

                                paxType = PaxTypes.Child;
                                Structure.PaxCompartmentList.SetPax(oldStructure.PaxCompartmentList.TotalNumberOf(paxType), paxType, false);

                                paxType = PaxTypes.Infant;
                                Structure.PaxCompartmentList.SetPax(oldStructure.PaxCompartmentList.TotalNumberOf(paxType), paxType, false);

                            }
                            else
                            {
                                PaxTypes paxType = PaxTypes.Adult;
                                Structure.PaxCompartmentList.SetPax(oldStructure.PaxCompartmentList.TotalNumberOf(paxType), paxType, false);
                            }
                        }

                        // Crew members are moved one by one and only while the new crew
                        // compartments have room for the role; any member without room is not
                        // added.
                        foreach (IECrew crew in oldStructure.CrewCompartmentList.GetCrew())
                        {
                            if (((EStructure)this.Structure).CrewCompartmentList.HasRoomFor(crew.CrewRole.Type))
                            {
                                ((EStructure)this.Structure).CrewCompartmentList.AddCrewByType(crew.CrewMember, crew.CrewRole.Type);
                            }
                        }
                        PropertyTransaction.Commit();
                    }
                }                
            }
        }

        /// <summary>
        /// A value that is not in the aircraft type's climb profile list raises a constraint
        /// exception and leaves the current profile unchanged.
        /// </summary>
        public IEAircraftClimbProfile CurrentClimbProfile
        {
            get
            {
                return m_currentClimbProfile;
            }
            set
            {
                if (aircraftType.ClimbProfileList.Contains(value))
                {
                    using (var PropertyTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "CurrentClimbProfile"))
                    {
                        m_currentClimbProfile = value;
                        PropertyTransaction.Commit();
                    }
                }
                else
                {
                    throwNotValidProfileException();
                }
            }
        }
        public IEAircraftCruiseProfile CurrentCruiseProfile
        {
            get
            {
                return m_currentCruiseProfile;
            }
            set
            {
                // Interpolated cruise profiles are accepted even though they are not in the type's
                // list; any other profile must be listed.
                if (aircraftType.CruiseProfileList.Contains(value) || value is Entity.Profiles.EInterpolatedCruiseProfile)
                {
                    using (var PropertyTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "CurrentCruiseProfile"))
                    {
                        m_currentCruiseProfile = value;
                        PropertyTransaction.Commit();
                    }
                }
                else
                {
                    throwNotValidProfileException();
                }
            }
        }
        /// <summary>
        /// Uses the same acceptance rule as CurrentCruiseProfile but is stored separately and
        /// raises its own property transaction.
        /// </summary>
        public IEAircraftCruiseProfile CurrentAlternateCruiseProfile
        {
            get
            {
                return m_currentAlternateCruiseProfile;
            }
            set
            {
                if (aircraftType.CruiseProfileList.Contains(value) || value is Entity.Profiles.EInterpolatedCruiseProfile)
                {
                    using (var PropertyTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "CurrentAlternateCruiseProfile"))
                    {
                        m_currentAlternateCruiseProfile = value;
                        PropertyTransaction.Commit();
                    }
                }
                else
                {
                    throwNotValidProfileException();
                }
            }
        }
        public IEAircraftDescendProfile CurrentDescendProfile
        {
            get
            {
                return m_currentDescendProfile;
            }
            set
            {
                // Follows the same membership rule as the climb profile setter, using the type's
                // descend profile list.
                if (aircraftType.DescendProfileList.Contains(value))
                {
                    using (var PropertyTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "CurrentDescendProfile"))
                    {
                        m_currentDescendProfile = value;
                        PropertyTransaction.Commit();
                    }
                }
                else
                {
                    throwNotValidProfileException();
                }
            }
        }
        public IEStructure Structure
        {
            get
            {
                return m_Structure;
            }
        }
        /// <summary>
        /// Dereferences the aircraft, so it needs a state created with an aircraft; it yields null
        /// when the aircraft's type is not an EAircraftType.
        /// </summary>
        protected EAircraftType aircraftType
        {
            get
            {
                return aircraft.Type as EAircraftType;
            }
        }

        /// <summary>
        /// The new state gets the default configuration and profiles from its constructor; for an
        /// EFBOAircraft those defaults are returned as they are. Otherwise each setting is taken
        /// from the old state, or from the type's default when the old value is null and the type
        /// lists one, and the load is then copied item by item.
        /// </summary>
        public static EAircraftState CreateNewAircraftState(EAircraftState oldState)
        {
            EAircraftState newState = new EAircraftState(oldState.aircraft);
            if (oldState.Aircraft is Entity.EFBOAircraft)
                return newState;


            EAircraftType type = oldState.aircraft.Type as EAircraftType;
            // Because the constructor has usually already applied a default configuration, this
            // assignment runs the setter's rebuild branch, so a fresh EStructure for the copied
            // configuration exists before the loads are copied below.
            if (oldState.CurrentConfiguration == null && type.ConfigurationList.Count() > 0)
                newState.CurrentConfiguration = type.ConfigurationList.GetDefault();
            else
                newState.CurrentConfiguration = oldState.m_currentConfiguration;

            if (oldState.CurrentClimbProfile == null && type.ClimbProfileList.Count() > 0)
                newState.CurrentClimbProfile = type.ClimbProfileList.GetDefault();
            else
                newState.CurrentClimbProfile = oldState.CurrentClimbProfile;

            if (oldState.CurrentCruiseProfile == null && type.CruiseProfileList.Count() > 0)
                newState.CurrentCruiseProfile = type.CruiseProfileList.GetDefault();
            else
                newState.CurrentCruiseProfile = oldState.CurrentCruiseProfile;

            if (oldState.CurrentDescendProfile == null && type.DescendProfileList.Count() > 0)
                newState.CurrentDescendProfile = type.DescendProfileList.GetDefault();
            else
                newState.CurrentDescendProfile = oldState.CurrentDescendProfile;



            // Both casts require the structures to exist, which means both states must have a
            // configuration at this point.
            EStructure newStructure = (EStructure)newState.Structure;
            EStructure oldStructure = (EStructure)oldState.Structure;

            // Load the structure
            EFuelTankList newFuelTankList = (newStructure.FuelTankList as EFuelTankList);


            foreach (EFuelTank oldFuelTank in (oldStructure.FuelTankList as EFuelTankList))
            {
                // Tanks are matched by specification id; an old tank with no counterpart in the
                // new configuration is skipped, along with its fuel and ballast.
                EFuelTank newFuelTank = newFuelTankList.Where(f => f.Specification.Id == oldFuelTank.Specification.Id).FirstOrDefault();
                if (newFuelTank != null)
                {
                    newFuelTank.CurrentFuelAmount = oldFuelTank.CurrentFuelAmount;
                    newFuelTank.CurrentBallastAmount = oldFuelTank.CurrentBallastAmount;

                
                }
            }

            // Load the cargo compartments
            ECargoCompartmentList oldCargoCompartmentList = (ECargoCompartmentList)oldStructure.CargoCompartmentList;
            ECargoCompartmentList newCargoCompartmentList = ((ECargoCompartmentList)newStructure.CargoCompartmentList);
            foreach (ECargoCompartment oldCargoCompartment in oldCargoCompartmentList)
            {
                // Cargo compartments are looked up by specification id and both cargo and luggage
                // weights are copied as they are.
                ECargoCompartment newCargoCompartment = newCargoCompartmentList.GetCompartmentById(oldCargoCompartment.Specification.Id);

                // Do not use the transaction control!
                newCargoCompartment.CargoWeight = oldCargoCompartment.CargoWeight;
                newCargoCompartment.LuggageWeight = oldCargoCompartment.LuggageWeight;
            }


            // Load the pax compartments
            EPaxCompartmentList oldPaxCompartmentList = (EPaxCompartmentList)oldStructure.PaxCompartmentList;
            EPaxCompartmentList newPaxCompartmentList = ((EPaxCompartmentList)newStructure.PaxCompartmentList);
            // Standard luggage is off while passengers are copied. Afterwards it is set to the
            // old state's value.
            newStructure.PaxCompartmentList.StandardLuggageEnabled = false;

            // For each passenger compartment, a custom weight is copied only when one is set, then
            // a new load object of the same kind (adult or standard) is attached to the new
            // compartment before its counts are filled in.
            foreach (EPaxCompartment oldPaxCompartment in oldPaxCompartmentList)
            {
                EPaxCompartment newPaxCompartment = newPaxCompartmentList.GetCompartmentById(oldPaxCompartment.Specification.Id);
                if (oldPaxCompartment.CustomWeight != null)
                    newPaxCompartment.CustomWeight = oldPaxCompartment.CustomWeight;

                if (oldPaxCompartment.PaxLoad is EAdultPaxLoad)
                {
                    EAdultPaxLoad newAdultLoad = new EAdultPaxLoad(newPaxCompartment);
                    newPaxCompartment.PaxLoad = newAdultLoad;
                    // The load is attached to the compartment before the count is set, so the
                    // count is written through the load that the compartment now holds.
                    newAdultLoad.AdultPax = ((EAdultPaxLoad)oldPaxCompartment.PaxLoad).AdultPax;
                }
                else
                {
                    EStandardPaxLoad newStanardLoad = new EStandardPaxLoad(newPaxCompartment);
                    newPaxCompartment.PaxLoad = newStanardLoad;
                    newStanardLoad.MalePax = ((EStandardPaxLoad)oldPaxCompartment.PaxLoad).MalePax;
                    newStanardLoad.FemalePax = ((EStandardPaxLoad)oldPaxCompartment.PaxLoad).FemalePax;
                    newStanardLoad.ChildPax = ((EStandardPaxLoad)oldPaxCompartment.PaxLoad).ChildPax;
                    newStanardLoad.InfantPax = ((EStandardPaxLoad)oldPaxCompartment.PaxLoad).InfantPax;

                }
            }
            // Restores the old luggage preference once all passenger counts are in place.
            newStructure.PaxCompartmentList.StandardLuggageEnabled = oldStructure.PaxCompartmentList.StandardLuggageEnabled;


            // Load the crew compartments
            // Add crew
            foreach (IECrew crew in oldStructure.CrewCompartmentList.GetAllCrew())
            {
                newStructure.CrewCompartmentList.AddCrewByType(crew.CrewMember, crew.CrewRole.Type);
            }


            return newState;
        }

        /// <summary>
        /// DryEmptyMass and GetBasicOperatingMass both return the configuration's basic mass;
        /// DryEmptyMass reads it through CurrentConfiguration, GetBasicOperatingMass through the
        /// stored field.
        /// </summary>
        public ASMass DryEmptyMass
        {
            get { return CurrentConfiguration.BasicMass; }
        }
        public ASMass GetBasicOperatingMass()
        {
            return m_currentConfiguration.BasicMass;
        }
        public double GetBasicOperatingArm()
        {
            return m_currentConfiguration.DryArm.BaseValue;
        }

        /// <summary>
        /// Returns the raw dry arm base value, with no envelope index conversion, unlike DryArm.
        /// </summary>
        public double DryEmptyArm
        {
            get { return GetBasicOperatingArm(); }
        }

        /// <summary>
        /// Removes passengers, fuel and ballast, cargo and luggage from a copy, while the crew
        /// stays on board. The clone's total weight is therefore basic mass plus crew, and this
        /// state is left unchanged.
        /// </summary>
        public EAircraftState CreateBasicOperatingClone()
        {
            // Create a clone of current state
            var emptyOperationState = EAircraftState.CreateNewAircraftState(this);

            // Remove all payload
            emptyOperationState.Structure.PaxCompartmentList.EmptyPaxCompartments();
            emptyOperationState.Structure.FuelTankList.emptyTanks(Domain.ASInterfaces.EntityInterfaces.TankEmptyType.BothFuelBallast);

            emptyOperationState.Structure.CargoCompartmentList.RemoveAllCargo();
            emptyOperationState.Structure.CargoCompartmentList.RemoveAllLuggage();

            return emptyOperationState;
        }
        /// <summary>
        /// Starts from the basic operating clone's total weight. When the load type id is 3, this
        /// state's crew weight is subtracted, e.g. 10,000 kg basic plus 240 kg crew gives 10,240
        /// kg, or 10,000 kg for type id 3.
        /// </summary>
        public ASMass GetDryOperationMass(IELoadType loadType)
        {
            if (!isStructureInitialized())
                throwInvalidStructureStateException();

            ASMass operationalMass = this.CreateBasicOperatingClone().CalculateTotalWeight();

            if (loadType != null && loadType.TypeId == 3)
            {
                // Do not include crew
                operationalMass -= Structure.CrewCompartmentList.TotalWeight;
                return operationalMass;
            }
            return operationalMass;

        }

        public Measurement<IUnit> CalculateCenterOfGravity()
        {
            if (!isStructureInitialized())
                throwInvalidStructureStateException();

            // Arm is total moment divided by total weight in kilograms, e.g. a moment of 52,000
            // over 10,000 kg gives 5.2, which is then converted to an index value if the envelope
            // requires it.
            double cgArm = ((CalculateTotalMoment().BaseValue) / CalculateTotalWeight().In<Kilogram>());
            IEAircraftEnvelope envelope = (Aircraft.Type as EAircraftType).Envelope;

            if (envelope.ShouldIndexValue())
                cgArm = envelope.ConvertToIndexedValue(cgArm);

            return ASGenericMeasurement.CreateWithNoUnit(cgArm);
        }
        /// <summary>
        /// Interpolates the envelope arm limit at the current weight in pounds. First it appends to
        /// the caller's list a point with the last point's X and a Y of 0, so the lowest segment
        /// reaches zero weight. A segment matches when the weight is at most 1 lb above point i and
        /// above point i+1. For example, with (20, 12000), (22, 8000) and 10,000 lb, the result is
        /// 20 + 2 × (10000 − 12000) / (8000 − 12000) = 21. When several segments match, the last
        /// one wins; when none matches, the result is 0.0.
        /// </summary>
        private double GetMinMaxArmValue(List<ASPoint> armList)
        {
            double minArem = 0.0;
            ASMass TOW = CalculateTotalWeight();
            armList.Add(new ASPoint(armList[(armList.Count - 1)].Pos2D.X, 0.0));
            double actualWeight = TOW.In<Pound>();
            int count = armList.Count;
            for (int i = 0; i < count; i++)
            {
                if (((actualWeight - 1) <= armList[i].Pos2D.Y) && (actualWeight > armList[(i + 1)].Pos2D.Y))
                {
                    minArem = (armList[i].Pos2D.X + ((((armList[(i + 1)].Pos2D.X - armList[i].Pos2D.X) * (actualWeight - armList[i].Pos2D.Y)) / (armList[(i + 1)].Pos2D.Y - armList[i].Pos2D.Y))));
                }
            }
            return minArem;
        }

        /// <summary>
        /// With an invalid envelope the arm stays 0.0, but index conversion is still applied to
        /// that 0.0 when the envelope asks for it.
        /// </summary>
        public Measurement<IUnit> CalculateMinArm()
        {
            if (!isStructureInitialized())
                throwInvalidStructureStateException();

            IEAircraftEnvelope envelope = (Aircraft.Type as EAircraftType).Envelope;
            double minArem = 0.0;
            if (envelope.IsEnvelopeValid)
            {
                // Get min arm list
                List<ASPoint> armList = envelope.GetMinArmList;
                minArem = GetMinMaxArmValue(armList);
            }

            if (envelope.ShouldIndexValue())
                minArem = envelope.ConvertToIndexedValue(minArem);


            return ASGenericMeasurement.CreateWithNoUnit(minArem);
        }
        /// <summary>
        /// Mirrors CalculateMinArm using the envelope's max arm list.
        /// </summary>
        public Measurement<IUnit> CalculateMaxArm()
        {
            if (!isStructureInitialized())
                throwInvalidStructureStateException();

            IEAircraftEnvelope envelope = (Aircraft.Type as EAircraftType).Envelope;
            double minArem = 0.0;
            if (envelope.IsEnvelopeValid)
            {
                // Get max arm list
                List<ASPoint> armList = envelope.GetMaxArmList;
                minArem = GetMinMaxArmValue(armList);
            }

            if (envelope.ShouldIndexValue())
                minArem = envelope.ConvertToIndexedValue(minArem);

            return ASGenericMeasurement.CreateWithNoUnit(minArem);
        }

        /// <summary>
        /// Sums configuration dry arm × basic mass plus each structural item's weight × station, in
        /// kilograms. For example, 5.0 × 10,000 kg = 50,000, and one 200 kg item at station 10
        /// brings it to 52,000. Only filled handling tanks contribute fuel moment.
        /// </summary>
        public Measurement<IUnit> CalculateTotalMoment()
        {
            if (!isStructureInitialized())
                throwInvalidStructureStateException();

            // Configuration + payload moment
            double totalMoment = m_currentConfiguration.DryArm.BaseValue * CurrentConfiguration.BasicMass.In<Kilogram>();

            foreach (EStructuralItem item in this.m_Structure.GetAllStructuralItems())
            {
                totalMoment += item.calculateWeight().In<Kilogram>() * item.Specification.Station.BaseValue;
            }
            return ASGenericMeasurement.CreateWithNoUnit(totalMoment);
        }
        public double CalculateMinimumArm()
        {
            var type = this.Aircraft.Type as EAircraftType;
            return 0.0;
        }
        public ASMass CalculateTotalWeight()
        {
            if (!isStructureInitialized())
                throwInvalidStructureStateException();

            // The structure weight plus basic mass is converted into the aircraft type's weight
            // unit and rounded to a whole unit with Math.Round's default to-even rule, e.g.
            // 10,240.5 becomes 10,240.
            double totalMass =  Math.Round((((m_Structure.TotalWeight() + CurrentConfiguration.BasicMass) as Measurement<IMassUnit>).In(this.Aircraft.Type.WeightUnit, -1)));

            return ASMass.Create(totalMass, this.Aircraft.Type.WeightUnit);
        }
    

        public ASMass GetZeroFuelMass()
        {
            // Because the total is already rounded, the zero fuel mass carries that rounding; the
            // fuel list's total fuel weight is subtracted from it.
            return CalculateTotalWeight() - (Structure as EStructure).FuelTankList.TotalFuelWeight();
        }
        public bool IsBalanced()
        {
            if (!isStructureInitialized())
                throwInvalidStructureStateException();

            Measurement<IUnit> COG = CalculateCenterOfGravity();

            // Round total weight to whole pounds
            ASMass TOW = CalculateTotalWeight();

            // The test point pairs the possibly indexed centre of gravity with the total weight
            // rounded to whole pounds, matching the envelope shape requested in pounds.
            ASPoint actualPoint = new ASPoint(COG.BaseValue, Math.Round(TOW.In<Pound>(), 0));

            // Uses double.Epsilon as the tolerance, so a point is only enclosed when it lies
            // inside the envelope surface, with effectively no margin.
            return (aircraftType.Envelope.GetEnvelopeShape(new Pound()) as ASSurface).IsEnclosed(actualPoint, double.Epsilon);

        }


        /// <summary>
        /// All fuel and ballast are removed from a copy and the given amount is added back,
        /// distributed by the tank list. When the copy has no structure, it is returned with no
        /// fuel change.
        /// </summary>
        public IEAircraftState CreateSpecificFuelState(ASMass remainingFuel)
        {
            var newState = EAircraftState.CreateNewAircraftState(this);

            if (newState.Structure != null)
            {
                newState.Structure.FuelTankList.emptyTanks(TankEmptyType.BothFuelBallast);
                newState.Structure.FuelTankList.AddFuel(remainingFuel);
            }

            return newState;
        }

        #region Private methods

        private void throwInvalidStructureStateException()
        {
            throw new ASAircraftIllegalStateException(SeverityLevel.Critical, StringRessource.ERR_INVALID_AIRCRAFTSTATAE_FOR_CALCULATION, new InvalidOperationException(), this);
        }
        /// <summary>
        /// The structure is null only when no configuration has been set on this state.
        /// </summary>
        private bool isStructureInitialized()
        {
            if (m_Structure == null)
                return false;

            return true;
        }

        private void throwNotValidProfileException()
        {
            throw new ASAircraftConstraintException(SeverityLevel.Critical, StringRessource.ERR_NOT_VALID_PERFORMANCE_PROFILE, new ArgumentException(), this);

        }
        #endregion

        /// <summary>
        /// Returns the delegate itself, which is null while nobody is subscribed.
        /// </summary>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return this.PropertyChanged;
        }

        /// <summary>
        /// A null controller is stored but not propagated, so the structure and configuration keep
        /// the controller they had.
        /// </summary>
        [YAXDontSerialize()]
        public ITransactionController TransactionController
        {
            get { return m_subject; }
            set 
            {
                m_subject = value;
                if (value != null)
                {
                    // Propagate the transaction controller to all members 
                    SetStructurePropertySubject(m_subject);
                    SetProfilePropertySubject(m_subject);
                    SetConfigurationPropertySubject(m_subject);
                }
            }
        }

        /// <summary>
        /// Returns false when no configuration has produced a structure yet; otherwise the
        /// structure forwards the controller to its four lists.
        /// </summary>
        public bool SetStructurePropertySubject(ITransactionController transactionController)
        {
            if (this.Structure != null)
            {
                (this.Structure as EStructure).TransactionController = transactionController;
                return true;
            }
            return false;
        }

        public bool SetProfilePropertySubject(ITransactionController transactionController)
        {
            return true;
        }

        /// <summary>
        /// Assigns the controller to the structure a second time when one exists, then to the
        /// current configuration; it returns true in every case.
        /// </summary>
        public bool SetConfigurationPropertySubject(ITransactionController subject)
        {
            if (this.Structure != null)
            {
                (this.Structure as EStructure).TransactionController = subject;
            }
            if (m_currentConfiguration != null)
                m_currentConfiguration.TransactionController = subject;

            return true;
        }
        private static ASLog s_log = ASLogManager.Instance.GetLogger(typeof(EAircraftState));
    }

}
