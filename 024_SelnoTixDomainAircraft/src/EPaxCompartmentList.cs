/*
 * Keeps the passenger compartments of one structure and runs list-wide pax operations on them.
 * Totals of pax, seats, free seats and weight are sums over the compartments, while filling is
 * handed to an auto-load strategy chosen in the constructor. Emptying, setting and adding pax run
 * inside an ASAutoOperationTransaction on this list, and each compartment change goes through that
 * compartment's EPaxLoad. UpdateStandardLuggage pushes the luggage of seated pax into the linked
 * cargo compartment list, so CargoCompartmentList must be assigned before that call.
 */
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft
{
    public class EPaxCompartmentList : EStructuralItemList<EPaxCompartment>, IEPaxCompartmentList
    {
        /// <summary>
        /// Last value given to StandardLuggageEnabled; the setter also copies it into every
        /// compartment held at that time.
        /// </summary>
        private bool m_StanardLuggageEnabled = true;
        /// <summary>
        /// Cached load type. The ChangePaxCompartmentsTo methods write it, but the
        /// PaxCompartmentLoadType getter recomputes and overwrites it on each read.
        /// </summary>
        private PaxLoadType m_PaxCompartmentLoadType = PaxLoadType.Adult;

        /// <summary>
        /// Fills compartments for AddPax and the list-wide SetPax; only the two-argument
        /// constructor assigns it.
        /// </summary>
        private IEPaxAutoLoadStrategy paxLoadStrategy;

        public EPaxCompartmentList()
        {
        }

        /// <summary>
        /// Picks the strategy from its type and gives it the aircraft state and this list; any type
        /// other than Sequential, BestCG or EvenlySpread throws ASAircraftException.
        /// </summary>
        public EPaxCompartmentList(IEAircraftState acState, PaxLoadStrategyType strategy)
        {
            if (strategy == PaxLoadStrategyType.Sequential)
                this.paxLoadStrategy = new ESequentialPaxLoadingStrategy(acState, this);
            else if (strategy == PaxLoadStrategyType.BestCG)
                this.paxLoadStrategy = new Entity.Autoload.Cargo.EPaxBestCGStrategy(acState, this);
            else if (strategy == PaxLoadStrategyType.EvenlySpread)
                this.paxLoadStrategy = new EEvenlySpreadPaxLoadingStrategy(acState, this);
            else
                throw new ASAircraftException();

        }

        public void ChangePaxCompartmentsToAdultLoad(bool transferPax = true)
        {
            using (ASAutoOperationTransaction.BeginTransaction(this, "ChangedPaxLoadTypes"))
            {
                this.m_PaxCompartmentLoadType = PaxLoadType.Adult;
                foreach (EPaxCompartment compartment in this)
                {
                    compartment.SetPaxLoadType(PaxLoadType.Adult, transferPassengers: transferPax);
                }
            }
        }

        public void ChangePaxCompartmentsToStandardLoad(bool transferPax = true)
        {
            using (ASAutoOperationTransaction.BeginTransaction(this, "ChangedPaxLoadTypes"))
            {
                this.m_PaxCompartmentLoadType = PaxLoadType.Standard;
                foreach (EPaxCompartment compartment in this)
                {
                    compartment.SetPaxLoadType(PaxLoadType.Standard, transferPassengers: transferPax);
                }
            }
        }

        public ASMass TotalPaxWeight()
        {
            ASMass mass = ASMass.Zero;
            foreach (EPaxCompartment compartment in this)
            {
                // Sums each compartment's own calculated weight, so an empty list returns
                // ASMass.Zero.
                mass += compartment.calculateWeight();
            }
            return mass;
        }

        public int TotalNumberOfPax()
        {
            int sum = 0;
            foreach (EPaxCompartment compartment in this)
            {
                // Uses TotalPax, which for a standard load also counts infants.
                sum += compartment.PaxLoad.TotalPax();
            }
            return sum;
        }

        public int TotalNumberOfFreeSeats()
        {
            int sum = 0;
            foreach (EPaxCompartment compartment in this)
            {
                sum += compartment.NumberOfFreeSeats;
            }
            return sum;
        }

        public int TotalNumberOf(PaxTypes type)
        {
            int sum = 0;
            foreach (EPaxCompartment compartment in this)
            {
                sum += compartment.PaxLoad.NumberOf(type);
            }
            return sum;
        }

        public void EmptyPaxCompartments()
        {
            // One transaction covers every compartment; besides the pax, each compartment's
            // CustomWeight is reset to zero.
            using (ASAutoOperationTransaction t = new ASAutoOperationTransaction(this, "Emptying pax"))
            {
                foreach (EPaxCompartment compartment in this)
                {
                    compartment.PaxLoad.Empty();
                    compartment.CustomWeight = ASMass.Zero;
                }
                t.Commit();
            }
        }

        /// <summary>
        /// Clears only the given pax type in every compartment and leaves CustomWeight as it is.
        /// </summary>
        public void EmptyPaxCompartments(PaxTypes type)
        {
            using (ASAutoOperationTransaction t = new ASAutoOperationTransaction(this, "Emptying pax"))
            {
                foreach (EPaxCompartment compartment in this)
                {
                    compartment.PaxLoad.Empty(type);
                }
                t.Commit();
            }
        }


        public bool SetPax(int numberOfPax, PaxTypes type, bool clearAll = true)
        {
            using (ASAutoOperationTransaction t = new ASAutoOperationTransaction(this, "Setting pax"))
            {
                // With clearAll, every pax type and the custom weight are emptied first. Otherwise
                // only pax of the given type are removed, and other types keep their seats, which
                // leaves fewer free seats for the strategy.
                if (clearAll)
                    this.EmptyPaxCompartments();
                else
                    this.EmptyPaxCompartments(type);

                // The result is whatever the auto-load strategy reports; the emptying above runs
                // in its own nested transaction before this call.
                bool returnedBool = this.paxLoadStrategy.AddPax(numberOfPax, type);
                t.Commit();
                return returnedBool;
            }
        }


        public bool AddPax(int numberOfPax, PaxTypes type)
        {
            using (ASAutoOperationTransaction t = new ASAutoOperationTransaction(this, "Adding pax"))
            {
                // Adds on top of the current load without emptying anything.
                bool returnedBool = this.paxLoadStrategy.AddPax(numberOfPax, type);
                t.Commit();
                return returnedBool;
            }
        }

        /// <summary>
        /// Replaces the count of one pax type in a single compartment through tryPaxAdd with
        /// fillCompartment false. The value tryPaxAdd returns is not used, so the result is always
        /// true even when pax were left out.
        /// </summary>
        public bool SetPax(EPaxCompartment compartment, int numberOfPax, PaxTypes type)
        {
            using (ASAutoOperationTransaction t = new ASAutoOperationTransaction(this, "Setting pax"))
            {
                compartment.PaxLoad.Empty(type);
                compartment.PaxLoad.tryPaxAdd(numberOfPax, type, false);
                t.Commit();
                return true;
            }
        }

        #region Validation Methods
        public bool StandardLuggageEnabled {
            set
            {
                m_StanardLuggageEnabled = value;
                // Only compartments already in the list receive the value.
                foreach (EPaxCompartment compartment in this)
                {
                    compartment.StandardLuggageEnabled = value;
                }
            }
            get
            {
                return m_StanardLuggageEnabled;
            }
        }

        /// <summary>
        /// Provides the PaxLoadType of the Structure/AircraftConfiguration according to the Payload Area configuration
        /// </summary>
        public PaxLoadType PaxCompartmentLoadType
        {
            // Reads as Adult unless the number of adult pax differs from the total. An
            // EStandardPaxLoad reports 0 for PaxTypes.Adult, so any pax in a standard compartment
            // makes the result Standard. With no pax at all both counts are 0 and the result is
            // Adult.
            get
            {
                // By default, every part of the aircraft is in adult load mode
                this.m_PaxCompartmentLoadType = PaxLoadType.Adult;
                int totalNumbPax = this.TotalNumberOfPax();
                // As soon as one PaxCompartment does not match the total pax/ total adult pax compartment, the load type must be a standard load
                if (this.TotalNumberOf(PaxTypes.Adult) != totalNumbPax)
                {
                    this.m_PaxCompartmentLoadType = PaxLoadType.Standard;
                }
                return this.m_PaxCompartmentLoadType;
            }

        }
        #endregion

        public void UpdateStandardLuggage()
        {
            ASMass standardLuggageMass = ASMass.Create<Kilogram>(0);
            foreach (EPaxCompartment item in this)
            {
                // OccupiedSeats leaves out infants on a standard load, so infants add no luggage.
                int numberOfPax = item.PaxLoad.OccupiedSeats();

                // Example: a StandardLuggage of 15 kg and 8 occupied seats give 120 kg for this
                // compartment.
                ASMass standardLuggage = (item.WeightParameters.StandardLuggage * numberOfPax);

                standardLuggageMass += standardLuggage;

            }
            // Existing luggage is removed from the cargo compartments before the recomputed total
            // is added as CargoType.Luggage.
            CargoCompartmentList.RemoveAllLuggage();
            CargoCompartmentList.AddWeight(standardLuggageMass, CargoType.Luggage);        
        }

        /// <summary>
        /// Sums the seat counts of all compartments, whether occupied or not.
        /// </summary>
        public int TotalNumberOfSeats()
        {
            int seats = 0;
            foreach (EPaxCompartment cmp in this)
            {
                seats += cmp.NumberOfSeats;
            }
            return seats;
        }

        /// <summary>
        /// Cargo list that receives the standard luggage; EStructure sets it when building the pax
        /// list.
        /// </summary>
        public IECargoCompartmentList CargoCompartmentList { get; set; }

    }
}
