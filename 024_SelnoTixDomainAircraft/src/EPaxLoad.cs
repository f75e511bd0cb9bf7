using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.Aircraft.Ressources;
using System.ComponentModel;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Abstract Pax Load Class
    /// Pax load can hold different number of different type of pax
    /// </summary>
    public abstract class EPaxLoad : INotifyPropertyTransactionEnabledObject
    {

        protected EPaxCompartment paxCompartment;

        /// <summary>
        /// The compartment supplies the seat limit and the luggage update. The load shares its
        /// transaction controller, so count changes join the compartment's transactions.
        /// </summary>
        public EPaxLoad(EPaxCompartment paxCompartment)
        {
            this.paxCompartment = paxCompartment;
            this.TransactionController = paxCompartment.TransactionController;
        }

        /// <summary>
        /// Leaves no compartment, and IsPaxSetAllowed and updateLuggage need one.
        /// </summary>
        public EPaxLoad()
        {
        }

        /// <summary>
        /// Checks whether changing one type's count from before to after stays within the seats.
        /// For example, with 100 seats and 95 occupied, changing a count from 5 to 12 gives 95 - 5
        /// + 12 = 102, which returns false. The specification must be an
        /// EPaxCompartmentSpecification.
        /// </summary>
        public bool IsPaxSetAllowed(int before, int after)
        {
            EPaxCompartmentSpecification compartmentSpecification = paxCompartment.Specification as EPaxCompartmentSpecification;
            

            if (this.OccupiedSeats() - before + after > compartmentSpecification.NumberOfSeats)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Here every pax takes a seat. EStandardPaxLoad overrides this to leave infants out.
        /// </summary>
        public virtual int OccupiedSeats()
        {
            return this.TotalPax();
        }

        /// <summary>
        /// Copies the counts into a new load bound to newPaxCompartment. Copying runs through the
        /// property setters, so the new compartment's seat checks and transactions apply. Returns
        /// null when the load is neither subtype.
        /// </summary>
        public static EPaxLoad CreateCopy(EPaxCompartment originalPaxCompartment, EPaxCompartment newPaxCompartment)
        {
            EPaxLoad newLoad = null;

            EPaxLoad originalLoad = originalPaxCompartment.PaxLoad;

            if (originalLoad is EAdultPaxLoad)
            {
                EAdultPaxLoad originalAdult = originalLoad as EAdultPaxLoad;
                EAdultPaxLoad newAdult = new EAdultPaxLoad(newPaxCompartment);

                newAdult.AdultPax = originalAdult.AdultPax;

                newLoad = newAdult;
            }
            if (originalLoad is EStandardPaxLoad)
            {
                EStandardPaxLoad originalStandard = originalLoad as EStandardPaxLoad;
                EStandardPaxLoad newStandard = new EStandardPaxLoad(newPaxCompartment);

                newStandard.MalePax = originalStandard.MalePax;
                newStandard.FemalePax = originalStandard.FemalePax;
                newStandard.ChildPax = originalStandard.ChildPax;
                newStandard.InfantPax = originalStandard.InfantPax;

                newLoad = newStandard;
            }

            return newLoad;
        }

        /// <summary>
        /// Do not delete this method. it's used for XML Serialization
        /// </summary>
        /// <returns></returns>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return this.PropertyChanged;
        }

        #region Transaction Enabled class related methods
        /// <summary>
        /// Not serialized. The compartment constructor assigns it.
        /// </summary>
        [YAXDontSerialize]
        public ITransactionController TransactionController { get; set; }

        #endregion

        #region Class Abstract Methods
        /// <summary>
        /// Adds a specific amount of pax to the Pax Load
        /// </summary>
        /// <param name="numberOfPax">Numbe rof Pax to add/param>
        /// <param name="type"></param>
        /// <returns>returns the amount of pax which could not be added because the number of free seats are lower than the desired add-amount</returns>
        public abstract int tryPaxAdd(int numberOfPax, PaxTypes type, bool fillCompartment);

        /// <summary>
        /// Empty the complete Pax Load
        /// </summary>
        public abstract void Empty();

        /// <summary>
        /// Empty parts of the Pax Load
        /// </summary>
        /// <param name="type">PaxType to be emptied</param>
        public abstract void Empty(PaxTypes type);

        /// <summary>
        /// Returns the total Pax in the Pax Payload
        /// </summary>
        /// <returns></returns>
        public abstract int TotalPax();

        /// <summary>
        /// Returns the total Number of a specific PaxType
        /// </summary>
        public abstract int NumberOf(PaxTypes type);
        #endregion

        /// <summary>
        /// Fires the PropertyChanged-Event to update the luggage of the attached Compartment
        /// </summary>
        protected void updateLuggage()
        {
            paxCompartment.OnPaxChange();
        }

        /// <summary>
        /// Throws an ASExeptions to indicate that the pax could not be added due to constraints
        /// </summary>
        /// <param name="paxTriedToBeSet">Number of pax which exceeed the limit</param>
        protected void throwPaxExceededException(int paxTriedToBeSet)
        {
            // Always throws. paxTriedToBeSet is only formatted into the message.
            String message = String.Format(StringRessource.ERR_EXCEEDED_PAX_LIMIT, paxTriedToBeSet);
            throw new ASAircraftConstraintException(Utility.ASErrorHandling.SeverityLevel.SEVERE_ERROR, message, new ArgumentException(), this);
        }

        /// <summary>
        /// Event to notify the load that the wees have been calculated
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
    }

}
