using SelnoTix.Domain.Aircraft.Entity.Autoload.Pax;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using System;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// A Compartment for passengers.
    /// </summary>
    public class EPaxCompartment : ECompartment
    {

        /// <summary>
        /// weight parameters are used to calculate the weight of the <see cref="ECompartment"/>. 
        /// </summary>
        private IEWeightParameters weightParameters;

        


        #region private variables
        /// <summary>
        /// Every constructor sets this to an adult load, so it is never null after construction.
        /// </summary>
        private EPaxLoad m_PaxLoad;
        private ASMass m_CustomWeight;
        private bool m_standardLuggageEnabled = true;


        /// <summary>
        /// Null when the parameterless constructor is used; OnPaxChange then throws while standard
        /// luggage is enabled.
        /// </summary>
        private IEPaxCompartmentList m_Parent;

        #endregion

        #region constructors

        /// <summary>
        /// Constructs a new <see cref="EPaxCompartment"/>
        /// </summary>
        public EPaxCompartment()
        {
            // Zero means no custom weight, so the weight is calculated from the weight parameters.
            this.m_CustomWeight = ASMass.Create<Kilogram>(0);

            this.PaxLoad = new EAdultPaxLoad(this);
        }

        /// <summary>
        /// Constructs a new <see cref="EPaxCompartment"/> with the specified 
        /// <see cref="EPaxCompartmentSpecification"/>. This constructor also puts a reference to the 
        /// passengercompartment list containing the compartment.
        /// </summary>
        public EPaxCompartment(EPaxCompartmentSpecification spec, IEPaxCompartmentList parent) : base(spec)
        {
            // Checked after the base constructor has run, so the base is already built when this
            // throws.
            if(parent == null)
                throw new System.InvalidOperationException($"Parent cannot be null in constructor");

            this.m_Parent = parent;
            this.m_CustomWeight = ASMass.Create<Kilogram>(0);

            this.PaxLoad = new EAdultPaxLoad(this);
        }

        #endregion

        #region events

        /// <summary>
        /// Dispatched when the underlying type of <see cref="EPaxLoad"/> changes.
        /// </summary>
        public event EventHandler PaxLoadChanged;
        #endregion

        private void OnPaxLoadChanged(PaxLoadType newType)
        {
            PaxLoadChanged?.Invoke(this, new PaxLoadChangedEventArgs(newType));
        }

        #region public data properties

        /// <summary>
        /// When a custom weight is specified, no weight paramters will be used to calculate the weight.
        /// </summary>
        public ASMass CustomWeight
        {
            get { return m_CustomWeight; }
            set
            {
                using (ASPropertyAutoTransaction trama = ASPropertyAutoTransaction.BeginTransaction(this, nameof(EPaxCompartment.CustomWeight)))
                {
                    m_CustomWeight = value;
                    trama.Commit();
                }
            }
        }

        /// <summary>
        /// Property for accessing the number of seats configured on this <see cref="EPaxCompartment"/>.
        /// </summary>
        public int NumberOfSeats
        {
            get
            {
                return ((EPaxCompartmentSpecification)this.Specification).NumberOfSeats;
            }
        }

        /// <summary>
        /// Property for accessing the number of free passenger seats on this <see cref="EPaxCompartment"/>.
        /// </summary>
        public int NumberOfFreeSeats
        {
            get
            {
                // Assumes the specification is an EPaxCompartmentSpecification; with another type
                // the cast yields null and this throws.
                return (this.Specification as EPaxCompartmentSpecification).NumberOfSeats - m_PaxLoad.OccupiedSeats();
            }
        }

        public int NumberOfOccupiedSeats
        {
            get
            {
                return NumberOfSeats - NumberOfFreeSeats;
            }
        }

        /// <summary>
        /// The <see cref="EPaxLoad"/> object that represents the active passengerload on this 
        /// passenger compartment.
        /// </summary>
        public EPaxLoad PaxLoad
        {
            get { return m_PaxLoad; }
            set
            {
                using (ASPropertyAutoTransaction trama = ASPropertyAutoTransaction.BeginTransaction(this, nameof(EPaxCompartment.PaxLoad)))
                {
                    this.m_PaxLoad = value;
                    // The new load must share this compartment's transaction controller so its
                    // changes take part in the same undo.
                    m_PaxLoad.TransactionController = this.TransactionController;
                    trama.Commit();
                }
            }
        }

        /// <summary>
        /// The <see cref="IEWeightParameters"/> object containing the standard weights used to calculate the
        /// weights of passengers. The weight parameters may have custom definitions depending on weight or preference
        /// </summary>
        public IEWeightParameters WeightParameters
        {
            get
            {
                return weightParameters;
            }
            set
            {
                using (ASPropertyAutoTransaction trama = ASPropertyAutoTransaction.BeginTransaction(this, nameof(EPaxCompartment.WeightParameters)))
                {
                    weightParameters = value;
                    trama.Commit();
                }
            }

        }
        #endregion

        /// <summary>
        /// Returns true if and only if changing the number of pax from the numberof pax before compared to the number of pax 
        /// after would not cause pax compartment to overflow.
        /// </summary>
        /// <param name="before">The number of pax before</param>
        /// <param name="after">The number of pax after</param>
        public bool isPaxSetAllowed(int before, int after)
        {
            EPaxCompartmentSpecification spec = this.Specification as EPaxCompartmentSpecification;

            // Swaps the old value for the new one in the current total. Example: 20 seats, 18
            // seated, before 5, after 8 gives 21, which is refused.
            if (this.PaxLoad.TotalPax() - before + after > spec.NumberOfSeats)
            {
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Sets the type of <see cref="EPaxLoad"/> object that describes the passenger  distribution in the 
        /// compartment. </summary>
        public void SetPaxLoadType(PaxLoadType type, bool transferPassengers)
        {
            if (type == PaxLoadType.Standard)
            {
                if (transferPassengers)
                {
                    // The count is read before the load is replaced, because the new load starts
                    // empty.
                    int i = this.m_PaxLoad.TotalPax();

                    this.PaxLoad = new EStandardPaxLoad(this);
                    // fillCompartment true means the return value is the overflow only; passengers
                    // that do not fit are lost.
                    this.PaxLoad.tryPaxAdd(i, PaxTypes.Adult, true);
                }
                else
                    this.PaxLoad = new EStandardPaxLoad(this);

                OnPaxLoadChanged(type);
            }

            else if(type == PaxLoadType.Adult)
            {
                // Switching to adults clears the custom weight so the calculated adult weight
                // applies.
                this.CustomWeight = ASMass.Create();
                if (transferPassengers)
                {
                    int i = this.m_PaxLoad.TotalPax();
                    this.PaxLoad = new EAdultPaxLoad(this);
                    this.PaxLoad.tryPaxAdd(i, PaxTypes.Adult, true);
                }
                else
                    this.PaxLoad = new EAdultPaxLoad(this);

                OnPaxLoadChanged(type);

            }
            else
            {
                throw new ASAircraftException();
            }
        }


        /// <summary>
        /// Calculates the weight of the object based on active weight parameters and the passenger load on 
        /// the compartment.
        /// </summary>
        public override ASMass calculateWeight()
        {

            // Any positive custom weight overrides the parameters; zero or less falls back to
            // them.
            if (m_CustomWeight.BaseValue > 0)
                return m_CustomWeight;                

            // Each type uses its own standard weight; a load that does not know a type reports
            // zero for it. Example: 10 adults at 84 kg gives 840 kg.
            ASMass calculatedWeight = ((weightParameters.Female * this.PaxLoad.NumberOf(PaxTypes.Female)) +
                (weightParameters.Male * this.PaxLoad.NumberOf(PaxTypes.Male)) +
                (weightParameters.Child * this.PaxLoad.NumberOf(PaxTypes.Child))) +
                (weightParameters.Infant * this.PaxLoad.NumberOf(PaxTypes.Infant)) +
                (weightParameters.Adult * this.PaxLoad.NumberOf(PaxTypes.Adult));

            return calculatedWeight;
        }

        public void OnPaxChange()
        {
            // When standard luggage is disabled, passenger changes do not alter the luggage.
            if(StandardLuggageEnabled)
            {
                if (m_Parent == null)
                    throw new InvalidOperationException("Parent cannot be null");

                m_Parent.UpdateStandardLuggage();
            }
        }

        public bool StandardLuggageEnabled
        {
            get { return m_standardLuggageEnabled; }
            set { m_standardLuggageEnabled = value; }
        }

        public override bool HasFreeSpace
        {
            get
            {
                // Negative free seats, after overfilling, count as no free space here.
                return this.NumberOfFreeSeats > 0;
            }
        }

        protected override void OnSubjectChanged()
        {
            // Keeps the load on the same transaction controller when the compartment's subject
            // changes.
            if(this.PaxLoad != null)
                this.PaxLoad.TransactionController = this.TransactionController;
        }
    }
}
