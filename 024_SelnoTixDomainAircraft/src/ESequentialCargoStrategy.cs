/*
 * Spreads a mass of cargo or luggage over the compartments one compartment at a time. The base
 * class's ChooseCompartment picks the next compartment, that compartment's try-add method takes a
 * share and returns the rest, and the loop repeats with that rest.
 */
using SelnoTix.Domain.Aircraft.Entity.Autoload;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft
{
    public class ESequentialCargoStrategy : ESequentialAutoLoadStrategy<ECargoCompartment>, IECargoAutoLoadStrategy
    {
        public ESequentialCargoStrategy(IEAircraftState acState, ECargoCompartmentList compartments) : base(acState, compartments)
        {
        }

        public bool Add(ASMass weighToAdd, CargoType type)
        {
            ASMass backLogweight = weighToAdd;

            // The loop stops only once the remainder equals the mass from ASMass.Create().
            while (backLogweight != ASMass.Create())
            {
                var compartment = ChooseCompartment();
                // False means mass remained with no compartment to take it; this method does not
                // undo what earlier passes already placed.
                if (compartment == null)
                    return false;

                // Only CargoType.Cargo uses the cargo path. Every other type goes through
                // TryLogageAdd.
                if (type == CargoType.Cargo)
                    backLogweight = compartment.TryCargoAdd(backLogweight);
                else
                    backLogweight = compartment.TryLogageAdd(backLogweight);

            }
            return true;
        }

        public override string StrategyName
        {
            get
            {
                return "Sequentail cargo strategy";
            }
        }
    }
}
