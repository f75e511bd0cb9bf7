/*
 * Places a cargo or baggage mass into compartments picked by the best-CG rule, giving each picked
 * compartment whatever is still unplaced until nothing remains.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft.Entity.Autoload.Cargo
{
    public class ECargoBestCGStrategy : EBestCGAutoLoadStrategy<ECargoCompartment>, IECargoAutoLoadStrategy
    {
        public ECargoBestCGStrategy(IEAircraftState state, EStructuralItemList<ECargoCompartment> comparmentList ) :base(state,comparmentList)
        {
           
        }
        #region IECargoAutoLoadStrategy Members

        public bool Add(ASMass weighToAdd, CargoType type)
        {
            ASMass remainingWeight = weighToAdd;
            // ASMass.Create() with no arguments serves as the zero mass here, so the loop ends
            // only once a compartment takes the whole remainder.
            while (remainingWeight != ASMass.Create())
            {
                ECargoCompartment compartment = ChooseCompartment(remainingWeight);

                if(compartment == null)
                {
                    // Returns false as soon as no compartment has free space; mass placed in
                    // earlier passes stays loaded.
                    return false;
                }

                if (type == CargoType.Cargo)
                {
                    remainingWeight = compartment.TryCargoAdd(remainingWeight);
                }
                else
                {
                    remainingWeight = compartment.TryLogageAdd(remainingWeight);
                }
            }
            return true;
        }

        #endregion
    }
}
