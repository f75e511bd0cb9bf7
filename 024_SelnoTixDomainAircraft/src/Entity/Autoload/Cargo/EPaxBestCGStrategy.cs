/*
 * Adds passengers one at a time, each to the compartment the best-CG rule picks for the configured
 * weight of one passenger of the given type.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Aircraft.Entity.Autoload.Pax;

namespace SelnoTix.Domain.Aircraft.Entity.Autoload.Cargo
{
    public class EPaxBestCGStrategy : EBestCGAutoLoadStrategy<EPaxCompartment>, IEPaxAutoLoadStrategy
    {
        #region Constructors/Destructors

        public EPaxBestCGStrategy(IEAircraftState acState, EPaxCompartmentList compartments) : base(acState, compartments)
        {
        }
        #endregion

        #region Public Methods

        public bool AddPax(int numberOfPax, PaxTypes type)
        {
            int remainingPax = numberOfPax;
            ChangePaxLoadType(type);

            while (remainingPax > 0)
            {
                int nrOfPaxToTry = 1;

                // Because nrOfPaxToTry stays 1, the mass passed in is the weight of a single
                // passenger of this type.
                EPaxCompartment compartment = ChooseCompartment(this.AircraftState.CurrentConfiguration.WeightParameters.GetPaxWeight(type) * nrOfPaxToTry);

                if (compartment == null)
                {
                    // Passengers already placed stay loaded when this returns false.
                    return false;
                }

                // add pax if the type of the add is compatible with the paxloadType of the compartment
                if (((type == PaxTypes.Default || type == PaxTypes.Adult || type == PaxTypes.Male) && compartment.PaxLoad is EAdultPaxLoad) || (type != PaxTypes.Adult && !(compartment.PaxLoad is EAdultPaxLoad)))
                {
                    // Default, Adult and Male fit compartments holding an EAdultPaxLoad, and every
                    // type except Adult fits the others, so Default and Male fit either kind; on a
                    // mismatch remainingPax is unchanged and the loop picks again.
                    compartment.PaxLoad.tryPaxAdd(1, type, false);
                    remainingPax--;
                }
            }
            return true;
        }
        #endregion

    }
}
