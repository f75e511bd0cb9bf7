using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.Aircraft.Entity.Autoload;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Passengers are placed one at a time, each into the compartment that the base class's
    /// ChooseCompartment returns.
    /// </summary>
    public class EEvenlySpreadPaxLoadingStrategy : EEvenlySpreadAutoLoadStrategy<EPaxCompartment>, IEPaxAutoLoadStrategy
    {

        #region Constructors

        /// <summary>
        /// Creates a new instance of <see cref="EEvenlySpreadPaxLoadingStrategy"/>
        /// </summary>
        /// <param name="acState">Current State of given <see cref="EAircraft"/>, which will be used for update of distribution point</param>
        /// <param name="list">List which is loaded in iteration</param>
        public EEvenlySpreadPaxLoadingStrategy(IEAircraftState acState, EPaxCompartmentList list) : base(acState, list) { }
        #endregion
        #region IEPaxLoadingStrategyMembers

        /// <summary>
        /// Method to add a certain amount of passengers to a given aircraft where the distribution is calculated by default algorithms
        /// </summary>
        /// <param name="numberOfPax">Number of passengers to add to aircraft</param>
        /// <param name="type">Passenger type to add</param>
        /// <returns>True if given amount of passengers is added fully, else false</returns>
        public bool AddPax(int numberOfPax, PaxTypes type)
        {
            var pax = numberOfPax;
            this.ChangePaxLoadType(type);
            // Zero passengers return true at once. The count only goes down when a passenger is
            // placed.
            while (pax != 0)
            {
                var currAdded = 1;
                var actualComp = ChooseCompartment();
                //Does not fit anywhere
                if (actualComp == null)
                {
                    // Passengers placed in earlier passes stay on board when this returns false.
                    return false;
                }
                //only add pax if they fit or no other fitting comparts are available
                if (((type == PaxTypes.Adult || type == PaxTypes.HalfAdult) && actualComp.PaxLoad is EAdultPaxLoad) || (type != PaxTypes.Adult && !(actualComp.PaxLoad is EAdultPaxLoad)))
                {
                    actualComp.PaxLoad.tryPaxAdd(currAdded, type, false);
                    pax = pax - currAdded;
                }
            }
            return true; // all passengers added
        }


        /// <summary>
        /// Name of strategy
        /// </summary>
        public override string StrategyName
        {
            get
            {
                return "Repetitive pax loading strategy";
            }
        }
        #endregion
    }
}
