using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Interface for a strategy pattern object for controlling the load of cargo and luggage weights
	/// </summary>
    public interface IECargoAutoLoadStrategy
    {
		/// <summary>
		/// Adds the specificed cargo/luggage weight to the compartments. Each strategy will determine how that weight is distributed in the
        /// avaliable cargo compartments
		/// </summary>
		/// <param name="weighToAdd">Weight to add</param>
		/// <param name="type">Cargo or luggage type weight</param>
		/// <returns>Boolean representing the outcome</returns>
		bool Add(ASMass weighToAdd, CargoType type);
	}
}
