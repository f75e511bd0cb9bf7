using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Strategy for adding fuel step by step. Callers repeat TryAddFuel or TryAddBallastFuel until
    /// it returns true, meaning a TOW or structural limit was hit or enough fuel was added.
    /// </summary>
    public interface IEFuelAutoLoadStrategy
    {
        /// <summary>
        /// Adds fuel to the fuel rule (as described in the strategy) and sets verificationMethod.
        /// </summary>
        /// <param name="fuelToAdd">The mass to add to the max fuel</param>
        /// <returns>Returns true if a limit has been reached (TOW or structure), or if enough fuel has been added</returns>
        bool TryAddFuel(ASMass fuelToAdd);

        /// <summary>
        /// Adds fuel to the ballast fuel (as described in the strategy) and sets verificationMethod.
        /// </summary>
        /// <param name="ballastToAdd">The mass to add to the max ballast</param>
        /// <returns>Returns true if a limit has been reached (TOW or structure), or if enough ballast has been added</returns>
        bool TryAddBallastFuel(ASMass ballastToAdd);
    }
}
