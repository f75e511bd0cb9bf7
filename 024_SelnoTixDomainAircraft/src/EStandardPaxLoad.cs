/*
 * Holds a compartment's pax as separate male, female, child and infant counts. The male, female
 * and child setters reject a value that would push occupied seats above the compartment's
 * NumberOfSeats. Accepted values are stored in a property transaction, and updateLuggage is then
 * called so the compartment reacts to the change. Infants take no seat: their setter has no
 * capacity check and no luggage update, and OccupiedSeats leaves them out while TotalPax counts
 * them. tryPaxAdd caps additions at the compartment's free seats and stores adult pax as male pax.
 */
using SelnoTix.Domain.Aircraft;
using System;
using SelnoTix.Domain.Aircraft.Ressources;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Standard Pax Load.
    /// Holds the amount of Male, Female, Child and Infanct pax
    /// </summary>
    public class EStandardPaxLoad : EPaxLoad
    {
        #region Constructors
        /// <summary>
        /// Leaves no compartment or transaction controller attached.
        /// </summary>
        public EStandardPaxLoad() { }

        public EStandardPaxLoad(EPaxCompartment ePaxCompartment) : base(ePaxCompartment) { }
        #endregion

        #region Properties
        /// <summary>
        /// Male Pax
        /// </summary>
        public int MalePax
        {
            set
            {
                // Setting the current value does nothing, so no transaction is opened for it.
                if (malePax != value)
                {
                    // IsPaxSetAllowed swaps the old count for the new one in OccupiedSeats and
                    // compares the result with NumberOfSeats. Example: with 10 seats, 4 male and 2
                    // female pax, setting MalePax to 9 gives 6 - 4 + 9 = 11, so the value is
                    // dropped silently without an exception.
                    int prevMalePax = this.MalePax;

                    // Check boundaries
                    if (IsPaxSetAllowed(prevMalePax, value))
                    {
                        // Commit changes to this Pax-Compartment
                        using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "MalePax"))
                        {
                            malePax = value;
                            // The luggage update happens inside the transaction, before the
                            // commit.
                            updateLuggage();
                            t.Commit();
                        }
                    }


                }
            }
            get
            {
                return this.malePax;
            }
        }


        /// <summary>
        /// Female Pax
        /// </summary>
        public int FemalePax
        {
            set
            {
                if (femalePax != value)
                {
                    int prevFemalePax = this.FemalePax;

                    // Check boundaries
                    if (IsPaxSetAllowed(prevFemalePax, value))
                    {
                        using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "FemalePax"))
                        {
                            femalePax = value;
                            updateLuggage();
                            t.Commit();
                        }
                    }


                }
            }
            get
            {
                return this.femalePax;
            }
        }

        /// <summary>
        /// Child Pax
        /// </summary>
        public int ChildPax
        {
            set
            {
                if (childPax != value)
                {
                    int prevChildPax = this.ChildPax;

                    // Check boundaries
                    if (IsPaxSetAllowed(prevChildPax, value))
                    {

                        using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "ChildPax"))
                        {
                            childPax = value;
                            updateLuggage();
                            t.Commit();
                        }
                    }

                }
            }
            get
            {
                return this.childPax;
            }
        }

        /// <summary>
        /// Infant Pax
        /// </summary>
        public int InfantPax
        {
            set
            {
                if (infantPax != value)
                {
                    // Infants are written without a capacity check and without updateLuggage,
                    // since they do not occupy a seat.
                    using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "InfantPax"))
                    {
                        infantPax = value;
                        t.Commit();
                    }

                }
            }
            get
            {
                return this.infantPax;
            }
        }
        #endregion

        public override int OccupiedSeats()
        {
            // Infants are subtracted, leaving male + female + child.
            return this.TotalPax() - this.InfantPax;
        }

        #region Abstract Methods Implementation
        /// <summary>
        /// Number of pax held by this pax load
        /// </summary>
        /// <returns></returns>
        public override int TotalPax()
        {
            // Counts infants too, so TotalPax can exceed the number of seats.
            return this.MalePax + this.FemalePax + this.InfantPax + this.ChildPax;
        }

        /// <summary>
        /// Empty the Pax Load
        /// </summary>
        public override void Empty()
        {
            // Goes through the setters, so each count that is not already zero is changed in its
            // own transaction.
            this.FemalePax = 0;
            this.MalePax = 0;
            this.ChildPax = 0;
            this.InfantPax = 0;
        }
        /// <summary>
        /// Empties a certain PaxType
        /// </summary>
        /// <param name="type">Type to be emptied</param>
        public override void Empty(PaxTypes type)
        {
            // PaxTypes.Adult matches no branch here, so emptying adults leaves this load
            // unchanged.
            if (type == PaxTypes.Female)
                this.FemalePax = 0;
            if (type == PaxTypes.Male)
                this.MalePax = 0;
            if (type == PaxTypes.Child)
                this.ChildPax = 0;
            if (type == PaxTypes.Infant)
                this.InfantPax = 0;
                
        }

        /// <summary>
        /// Tries to add pax. If free seats are not available, the amount of free pax will be added and the rest will be lost.
        /// Number of pax, which could not be added will be returned by this method.
        /// </summary>
        /// <param name="numberOfPax"></param>
        /// <param name="type"></param>
        public override int tryPaxAdd(int numberOfPax, PaxTypes type, bool fillCompartment)
        {

            // Overflow case: only as many pax as there are free seats are added, and the rest are
            // returned as lost. Example: 5 free seats and 8 female pax add 5 and return 3. Infants
            // never reach this branch, and a count equal to the free seats goes to the normal path
            // below.
            if (numberOfPax > paxCompartment.NumberOfFreeSeats && type != PaxTypes.Infant)
            {
                int numberOfPaxLost = numberOfPax - paxCompartment.NumberOfFreeSeats;

                switch (type)
                {
                    // Adult pax are stored as male pax, since this load has no adult count.
                    case PaxTypes.Adult:
                        this.MalePax += this.paxCompartment.NumberOfFreeSeats; break;
                    case PaxTypes.Male:
                        this.MalePax += this.paxCompartment.NumberOfFreeSeats; break;
                    case PaxTypes.Female:
                        this.FemalePax += this.paxCompartment.NumberOfFreeSeats; break;
                    case PaxTypes.Child:
                        this.ChildPax += this.paxCompartment.NumberOfFreeSeats; break;
                    case PaxTypes.Infant:
                        this.InfantPax += this.paxCompartment.NumberOfFreeSeats; break;
                    default:
                        throw new ASAircraftException(SeverityLevel.ERROR, StringRessource.ERR_PAX_TYPE_NOT_RECOGNIZED, new ArgumentException(), this);
                }

                return numberOfPaxLost;
            }

            // Unless the compartment is to be filled, the remaining free seats are returned (infants take no seat)
            int remainingSeats = 0;
            // Example: 5 free seats and 3 male pax with fillCompartment false return 2; with
            // fillCompartment true, or for infants, 0 is returned.
            if (!fillCompartment && type != PaxTypes.Infant)
                remainingSeats = paxCompartment.NumberOfFreeSeats - numberOfPax;

            switch (type)
            {
                case PaxTypes.Adult:
                    this.MalePax += numberOfPax;
                    break;
                case PaxTypes.Male:
                    this.MalePax += numberOfPax; break;
                case PaxTypes.Female:
                    this.FemalePax += numberOfPax; break;
                case PaxTypes.Child:
                    this.ChildPax += numberOfPax; break;
                case PaxTypes.Infant:
                    this.InfantPax += numberOfPax; break;
                default:
                    throw new ASAircraftException(SeverityLevel.ERROR, StringRessource.ERR_PAX_TYPE_NOT_RECOGNIZED, new ArgumentException(), this);
            }

            // Here the return value means remaining free seats, while in the overflow branch above
            // it means lost pax.
            return remainingSeats;
        }

        /// <summary>
        /// Returns the number of a specific pax type
        /// </summary>
        /// <param name="type">type</param>
        /// <returns></returns>
        public override int NumberOf(PaxTypes type)
        {
            // Reads the fields directly; PaxTypes.Adult and any other type give 0.
            if (type == PaxTypes.Child)
                return this.childPax;
            else if (type == PaxTypes.Male)
                return this.malePax;
            else if (type == PaxTypes.Female)
                return this.femalePax;
            else if (type == PaxTypes.Infant)
                return this.infantPax;
            return 0;
        }
        #endregion

        #region Private Fields
        /// <summary>
        /// Backing counts; only the setters check seat capacity, which is why tryPaxAdd and Empty
        /// go through them.
        /// </summary>
        private int malePax;

        private int femalePax;

        private int childPax;
        private int infantPax;
        #endregion







    }

}
