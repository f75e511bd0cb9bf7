/*
 * Keeps a passenger load made of a single count, adult passengers, for one passenger compartment.
 * Every change to that count goes through the AdultPax setter, which checks the compartment's seat
 * limit, writes the value inside a property transaction, updates luggage and commits. Empty and
 * tryPaxAdd both write through the setter, so they get the same check and luggage update. Queries
 * for any other passenger type answer zero.
 */
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.Aircraft
{
    public class EAdultPaxLoad : EPaxLoad
    {
        private int adultPax = 0;

        public EAdultPaxLoad(EPaxCompartment paxCompartment) : base(paxCompartment)
        {
        }

        public EAdultPaxLoad() : base()
        {
        }

        #region Properties

        public int AdultPax {
            get { return adultPax; }
            set {
                // Setting the value it already holds does nothing: no check, no transaction and no
                // luggage update.
                if (adultPax != value)
                {
                    int currentValue = this.AdultPax;
                    // IsPaxSetAllowed gets the old and new count; if it refuses, nothing is
                    // written and the exception is thrown instead.
                    if (IsPaxSetAllowed(currentValue, value))
                    {
                        using (ASPropertyAutoTransaction transaction =
                                    ASPropertyAutoTransaction.BeginTransaction(this, nameof(AdultPax)))
                        {
                            adultPax = value;

                            // The luggage update runs before Commit, so it belongs to the same
                            // transaction as the new count.
                            updateLuggage();
                            transaction.Commit();
                        }
                    }
                    else
                        throwPaxExceededException(value);
                }
            }
        }

        #endregion

        public override int TotalPax()
        {
            return this.AdultPax;
        }

        public override void Empty()
        {
            this.AdultPax = 0;
        }

        public override void Empty(ASInterfaces.EntityInterfaces.PaxTypes type)
        {
            if(type == ASInterfaces.EntityInterfaces.PaxTypes.Adult)
                this.AdultPax = 0;
        }

        /// <summary>
        /// Adds everyone as adults whatever type is passed, and returns a leftover. With 5 free
        /// seats, adding 8 seats 5 and returns the 3 that did not fit. Adding 3 returns 0 when
        /// fillCompartment is true, or the 2 seats still empty when it is false.
        /// </summary>
        public override int tryPaxAdd(int numberOfPax, ASInterfaces.EntityInterfaces.PaxTypes type, bool fillCompartment)
        {

            if (numberOfPax > paxCompartment.NumberOfFreeSeats)
            {
                int remainingPax = numberOfPax - paxCompartment.NumberOfFreeSeats;
                this.AdultPax += paxCompartment.NumberOfFreeSeats;

                return remainingPax;
            }
            else
            {
                int unfilledPax = 0;

                if (fillCompartment == false)
                    unfilledPax = paxCompartment.NumberOfFreeSeats - numberOfPax;

                this.AdultPax += numberOfPax;
                return unfilledPax;

            }
        }

        public override int NumberOf(ASInterfaces.EntityInterfaces.PaxTypes type)
        {
            if (type == ASInterfaces.EntityInterfaces.PaxTypes.Adult)
                return AdultPax;
            else
                return 0;
        }
    }
}
