/*
 * Seats a number of passengers of one type. It first switches the load type with
 * ChangePaxLoadType. It then repeatedly asks the base class for a compartment and lets that
 * compartment's passenger load take as many as it can; tryPaxAdd returns how many are still left.
 */
using SelnoTix.Domain.Aircraft.Entity.Autoload;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    public class ESequentialPaxLoadingStrategy : ESequentialAutoLoadStrategy<EPaxCompartment>, IEPaxAutoLoadStrategy
    {
        public ESequentialPaxLoadingStrategy(IEAircraftState acState, EPaxCompartmentList list) : base(acState, list)
        {

        }

        /// <summary> Adds a pax.</summary>
        /// 
        /// <date>2017/10/12</date>
        /// <version>v0.2</version>
        ///
        /// <param name="numberOfPax"> Number of pax.</param>
        /// <param name="type">        The pax type.</param>
        ///
        /// <returns> true if it succeeds, false if it fails.</returns>
        public bool AddPax(int numberOfPax, PaxTypes type)
        {
            int paxToAdd = numberOfPax;

            //Change the pax group
            ChangePaxLoadType(type);

            while (paxToAdd != 0)
            {
                // The flag passed here is false only for infants.
                var compartment = ChooseCompartment(type != PaxTypes.Infant);
                if (compartment == null)
                    return false;

                // Adult goes only into adult loads, Male, Female, Child and Infant go only into
                // non-adult loads, and Default goes into either. When neither branch matches, the
                // count is unchanged and the loop picks again.
                if ((type == PaxTypes.Default || type == PaxTypes.Adult) && compartment.PaxLoad is EAdultPaxLoad)
                {
                    paxToAdd = compartment.PaxLoad.tryPaxAdd(paxToAdd, type, true);
                }
                else if(type != PaxTypes.Adult && !(compartment.PaxLoad is EAdultPaxLoad))
                {
                    paxToAdd = compartment.PaxLoad.tryPaxAdd(paxToAdd, type, true);
                }
            }
            return true;
        }

        public override string StrategyName
        {
            get
            {
                return "Sequential pax loading strategy";
            }
        }
    }
}
