/*
 * Builds the four load lists of one aircraft state (cargo, passengers, fuel and crew) from a
 * structure profile, and gives each list this structure as its owner. TotalWeight adds the four
 * list weights, without the configuration's basic mass, and GetAllStructuralItems feeds the items
 * to the owning state's moment calculation. Setting TransactionController pushes the controller
 * down to all four lists and throws as soon as one of them is missing.
 */
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// A structure is a collection of structural items. These structural items are being loaded in the structure, 
    /// and the weight and arm of these items will count for the total aircraft weight and balance.
    /// </summary>
    public class EStructure : IEStructure
    {
        public IEAircraftState AircraftState { get; protected set; }
        public IEFuelTankList FuelTankList { get; protected set; }
        public IECargoCompartmentList CargoCompartmentList { get; protected set; }
        public IEPaxCompartmentList PaxCompartmentList { get; protected set; }
        public IECrewCompartmentList CrewCompartmentList { get; protected set; }

        private EAircraftStructureProfile profile;

        /// <summary>
        /// Both arguments are required; the fuel list also takes its tank emptying rule from the
        /// profile's fuel handling profile. All four lists exist once the constructor returns,
        /// which the TransactionController setter relies on.
        /// </summary>
        public EStructure(IEAircraftState aircraftState, EAircraftStructureProfile profile)
        {

            if(aircraftState == null)
                throw new ArgumentNullException("Aircraft state cannot be null for a new structure");   

            if (profile == null)
                throw new ArgumentNullException("aircraft structure profile cannot be null for a new structure");
            this.AircraftState = aircraftState;
            this.profile = profile;
            this.CargoCompartmentList = new ECargoCompartmentList(profile.CargoCompartmentList, this);
            this.PaxCompartmentList = new EPaxCompartmentList(profile.PaxCompartmentList, this);
            this.FuelTankList = new EFuelTankList(profile.FuelTanksList, this, profile.FuelHandlingProfile.TankEmptyType);
            this.CrewCompartmentList = new ECrewCompartmentList(profile.CrewCompartmentList, this);
        }

        /// <summary>
        /// Fuel is counted through TotalFuelWeight while the other lists use TotalWeight; the
        /// owning state adds the configuration's basic mass on top.
        /// </summary>
        public ASMass TotalWeight()
        {
            return this.FuelTankList.TotalFuelWeight()
                + this.CargoCompartmentList.TotalWeight
                + this.PaxCompartmentList.TotalWeight
                + this.CrewCompartmentList.TotalWeight;
        }

        /// <summary>
        /// Yields only the filled handling tanks from the fuel list but every cargo, passenger and
        /// crew compartment, so empty tanks add no moment.
        /// </summary>
        public IEnumerable<IEStructuralItem> GetAllStructuralItems()
        {
            return this.FuelTankList.GetFilledHandlingTanks().
                Concat<IEStructuralItem>(this.CargoCompartmentList).
                Concat(this.PaxCompartmentList).
                Concat(this.CrewCompartmentList);
        }


        [YAXLib.YAXDontSerialize()]
        public Utilities.ASDesignPatterns.TransactionControl.ITransactionController TransactionController
        {
            get { return m_subject; }
            // A null value is only stored; a non-null one is passed to fuel, cargo, passenger and
            // crew lists in that order, and a missing list throws after the earlier lists have
            // already received it.
            set
            {
                m_subject = value;
                if (value != null)
                {
                    // Propagate the transaction controller to all properties
                    if(!SetFuelTanklistPropertySubject(m_subject))
                        throw new ASException(SeverityLevel.Critical, "Propagation of transaction controller failed, FuelTankList cannot be null!", this);

                    if (!SetCargoCompartmentListPropertySubject(m_subject))
                        throw new ASException(SeverityLevel.Critical, "Propagation of transaction controller failed, CargoCompartmentList cannot be null!", this);

                    if (!SetPaxCompartmentListPropertySubject(m_subject))
                        throw new ASException(SeverityLevel.Critical, "Propagation of transaction controller failed, PaxCompartmentList cannot be null!", this);

                    if (!SetCrewCompartmentListPropertySubject(m_subject))
                        throw new ASException(SeverityLevel.Critical, "Propagation of transaction controller failed, CrewCompartmentList cannot be null!", this);

                }

            }
        }

        private Utilities.ASDesignPatterns.TransactionControl.ITransactionController m_subject;

        /// <summary>
        /// Each of the four Set…PropertySubject methods returns false only when its list is null;
        /// the setter above turns that false into an ASException.
        /// </summary>
        public bool SetFuelTanklistPropertySubject(Utilities.ASDesignPatterns.TransactionControl.ITransactionController transactionController)
        {
            if(this.FuelTankList != null)
            {
                (this.FuelTankList as EFuelTankList).TransactionController = transactionController;
                return true;
            }
            return false;
        }

        public bool SetCargoCompartmentListPropertySubject(Utilities.ASDesignPatterns.TransactionControl.ITransactionController transactionController)
        {
            if (this.CargoCompartmentList != null)
            {
                (this.CargoCompartmentList as ECargoCompartmentList).TransactionController = transactionController;
                return true;
            }
            return false;
        }
        public bool SetPaxCompartmentListPropertySubject(Utilities.ASDesignPatterns.TransactionControl.ITransactionController transactionController)
        {
            if (this.PaxCompartmentList != null)
            {
                (this.PaxCompartmentList as EPaxCompartmentList).TransactionController = transactionController;
                return true;
            }
            return false;
        }
        public bool SetCrewCompartmentListPropertySubject(Utilities.ASDesignPatterns.TransactionControl.ITransactionController transactionController)
        {
            if (this.CrewCompartmentList != null)
            {
                (this.CrewCompartmentList as ECrewCompartmentList).TransactionController = transactionController;
                return true;
            }
            return false;
        }

    }
}
