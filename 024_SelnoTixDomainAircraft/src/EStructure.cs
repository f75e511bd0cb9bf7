/*
 * Builds an aircraft's structural items from a structure profile and offers weight totals over
 * them. The constructor checks for a structure specification and then creates the fuel tank,
 * cargo, passenger and crew lists, each filled from its specifications; the first three also get a
 * load strategy from the profile. TotalWeight sums every item of all four lists, while
 * CalculateTrafficLoad sums only pax and cargo items. A transaction controller assigned to the
 * structure is passed on to each list, which passes it to its items. An instance made with the
 * parameterless constructor has no specification, and its methods that check for it throw.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.Aircraft.Ressources;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
    public class EStructure : IEStructure
    {
        /// <summary>
        /// Transaction Controller
        /// </summary>
        private ITransactionController m_subject;

        /// <summary>
        /// Null only after the parameterless constructor; TotalWeight, CalculateTrafficLoad and
        /// GetAllStructuralItems throw the not-initialized exception while it is null.
        /// </summary>
        private EStructureSpecification structureSpec;
        private ECrewCompartmentList crewCompartmentList;
        private EFuelTankList fuelTankList;
        private ECargoCompartmentList cargoCompartmentList;
        private EPaxCompartmentList paxCompartmentList;

        public EStructure(){}

        /// <summary>
        /// A missing specification throws before any list is built.
        /// </summary>
        public EStructure(IEAircraftState acState, EAircraftStructureProfile structureProfile)
        {
            // Setting up the Structure
            if (structureProfile.StructureSpecification == null)
                throw new ASAircraftConstraintException(Utility.ASErrorHandling.SeverityLevel.SEVERE_ERROR,
                  StringRessource.ERR_STRUCTURE_SPECIFICATION_NULL, new ArgumentNullException(), this);
            this.structureSpec = structureProfile.StructureSpecification;

            // Setup the structure items based on the specification
            this.initializeStructure(structureProfile, acState);
        }

        #region Properties

        /// <summary>
        /// Structural Specification
        /// </summary>
        public EStructureSpecification StructureSpec { get { return structureSpec; } }

        /// <summary>
        /// Pax Compartment List
        /// </summary>
        public IEPaxCompartmentList PaxCompartmentList
        {
            get
            {
                // Returned as the interface; GetAllStructuralItems and CalculateTrafficLoad cast
                // it back to the concrete list.
                return this.paxCompartmentList;
            }
        }

        /// <summary>
        /// Fuel Tank List
        /// </summary>
        public IEFuelTankList FuelTankList
        {
            get
            {
                return this.fuelTankList;
            }
        }

        /// <summary>
        /// Cargo Components List
        /// </summary>
        public IECargoCompartmentList CargoCompartmentList
        {
            get
            {
                return this.cargoCompartmentList;
            }
        }

        /// <summary>
        /// Crew Compartment Lists
        /// </summary>
        public IECrewCompartmentList CrewCompartmentList
        {
            get
            {
                return this.crewCompartmentList;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Calculates the weight of the structure
        /// </summary>
        /// <returns></returns>
        public ASMass TotalWeight()
        {
            if (structureSpec == null)
            {
                this.throwNotInitException();
            }

            // Adds fuel tank, pax, cargo and crew items in that order, starting from 0 kg.
            ASMass mass = ASMass.Create<Kilogram>(0);

            foreach (EStructuralItem item in this.GetAllStructuralItems())
            {
                mass += item.calculateWeight();
            }


            return mass;

        }

        /// <summary>
        /// Calculates only Traffic Load related weight (Cargo + Passengers)
        /// </summary>
        /// <returns></returns>
        public ASMass CalculateTrafficLoad()
        {
            if (structureSpec == null)
            {
                this.throwNotInitException();
            }

            List<EStructuralItem> listOfAllLoadItems = new List<EStructuralItem>();
            // Only pax and cargo items count as traffic load; fuel tanks and crew are left out.
            listOfAllLoadItems.AddRange(this.PaxCompartmentList as EPaxCompartmentList);
            listOfAllLoadItems.AddRange(this.CargoCompartmentList as ECargoCompartmentList);


            ASMass mass = ASMass.Create();


            foreach (EStructuralItem item in listOfAllLoadItems)
            {
                mass += item.calculateWeight();
            }

            return mass;
        }

        /// <summary>
        /// Returns an Enumarble Collections of all StructuralItems
        /// </summary>
        public IEnumerable<EStructuralItem> GetAllStructuralItems()
        {
            if (structureSpec == null)
            {
                this.throwNotInitException();
            }

            // A new list is built on each call, so callers can change it without touching the
            // structure's own lists.
            List<EStructuralItem> list = new List<EStructuralItem>();

            // The as-casts succeed because the properties return the concrete list fields.
            list.AddRange(this.FuelTankList as EFuelTankList);
            list.AddRange(this.PaxCompartmentList as EPaxCompartmentList);
            list.AddRange(this.CargoCompartmentList as ECargoCompartmentList);
            list.AddRange(this.CrewCompartmentList as ECrewCompartmentList);


            return list;
        }
        #endregion

        #region Transaction Enabled Method Implementations

        /// <summary>
        /// Do not delete. Used for YAXSerialization
        /// </summary>
        /// <returns></returns>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return this.PropertyChanged;
        }

        [YAXDontSerialize]
        public ITransactionController TransactionController
        {
            get
            {
                return this.m_subject;
            }
            set
            {
                // Stored first so that updateStructureItems reads the new value.
                this.m_subject = value;
                this.updateStructureItems();
            }
        }


        public event PropertyChangedEventHandler PropertyChanged;



        #endregion

        #region Private Methods
        /// <summary>
        /// Sets the Transaction Controller to all Structure List Objects
        /// </summary>
        protected virtual void updateStructureItems()
        {
            // A null controller is not passed on, so the lists keep whatever controller they had.
            if (TransactionController != null) {
                    this.crewCompartmentList.TransactionController = this.TransactionController;
                    this.fuelTankList.TransactionController = this.TransactionController;
                    this.cargoCompartmentList.TransactionController = this.TransactionController;
                    this.paxCompartmentList.TransactionController = this.TransactionController;
                }

        }

        /// <summary>
        /// Invokes the AircraftException upon any method calls before the actual aircraft structure has been initialized
        /// </summary>
        private void throwNotInitException()
        {
            throw new ASAircraftConstraintException(Utility.ASErrorHandling.SeverityLevel.SEVERE_ERROR,
                    StringRessource.ERR_STRUCTURE_NOT_INIT, new InvalidOperationException(), this);
        }

        /// <summary>
        /// Initializes the structure items based on the defined structure items
        /// </summary>
        private void initializeStructure(EAircraftStructureProfile structureProfile, IEAircraftState acState)
        {
            // Fuel Tanks
            EFuelTankList fuelTanks = new EFuelTankList(acState, structureProfile.FuelStrategy);
            // Each fuel tank specification yields its tank object, which joins the list and takes
            // over the list's controller.
            foreach (EFuelTankSpecification fuelTankSpecification in structureProfile.StructureSpecification.FuelTankSpecifications)
            {
                fuelTanks.AddStructure(fuelTankSpecification.GetSetupObject());
            }

            // Cargo Compartments
            ECargoCompartmentList cargoCompartments = new ECargoCompartmentList(acState, structureProfile.CargoStrategy);
            foreach (ECargoCompartmentSpecification cargoList in structureProfile.StructureSpecification.CargoCompartmentSpecifications)
            {
                cargoCompartments.AddStructure(cargoList.GetSetupObject());
            }

            // Pax Compartments
            EPaxCompartmentList paxCompartments = new EPaxCompartmentList(acState, structureProfile.PaxLoadStrategy);
            // The cargo list is linked before pax compartments are added, because
            // EPaxCompartmentList.UpdateStandardLuggage moves luggage into it.
            paxCompartments.CargoCompartmentList = cargoCompartments;
            foreach (EPaxCompartmentSpecification paxCompartment in structureProfile.StructureSpecification.PaxCompartmentSpecifications)
            {
                // Each pax compartment is created with the list it belongs to and gets the
                // profile's weight parameters, whose StandardLuggage value drives the luggage
                // total.
                EPaxCompartment pax = (EPaxCompartment)paxCompartment.GetSetupObject(paxCompartments);
                pax.WeightParameters = structureProfile.WeightParameters;
                paxCompartments.AddStructure(pax);
            }

            // Crew Compartments
            ECrewCompartmentList crewCompartments = new ECrewCompartmentList();

            foreach (ECrewCompartmentSpecification crewCompartment in structureProfile.StructureSpecification.CrewCompartmentSpecifications)
            {
                ECrewCompartment crew = (ECrewCompartment)crewCompartment.GetSetupObject();
                // Each crew compartment is given the whole crew list as its CrewValidator.
                crew.CrewValidator = crewCompartments;
                crewCompartments.AddStructure(crew);
            }

            // The fields are assigned only after all four lists are complete.
            this.cargoCompartmentList = cargoCompartments;
            this.paxCompartmentList = paxCompartments;
            this.crewCompartmentList = crewCompartments;
            this.fuelTankList = fuelTanks;

            // During construction no controller has been set yet, so this call passes nothing on;
            // the lists receive one when TransactionController is assigned later.
            updateStructureItems();
        }

        #endregion
    }
}
