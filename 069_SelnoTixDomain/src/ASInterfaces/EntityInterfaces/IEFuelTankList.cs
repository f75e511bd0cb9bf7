/*
 * Manages fuel and ballast across a set of tanks. It adds or sets fuel mass, sets ballast, and
 * empties tanks. It also reports total capacity, fuel weight, ballast weight and remaining
 * capacity.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFuelTankList
    {
        /// <summary>
        /// Returns a bool rather than throwing, so callers learn the outcome from the return value.
        /// </summary>
        bool AddFuel(ASMass weightToAdd);

        /// <summary>
        /// With no argument, both fuel and ballast are emptied.
        /// </summary>
        void emptyTanks(TankEmptyType type = TankEmptyType.BothFuelBallast);

        void SetFuel(ASMass actualFuel);

        void SetBallastFuel(ASMass ballastFuel);

        ASMass TotalFuelCapacity();

        ASMass TotalFuelWeight();

        ASMass TotalBallastWeight();

        ASMass TotalRemainingCapacity();

        bool UseBallastTank();
    }
}
