using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Container of cargo/luggage compartments
	/// </summary>
	public interface IECargoCompartmentList
	{
		/// <summary>
		/// Adds a weight to the list according to a strategy
		/// </summary>
		/// <param name="weight">Weight to add</param>
		/// <param name="type">Cargo type</param>
		/// <returns>Strategy specific type value</returns>
		bool AddWeight(ASMass weight, CargoType type);

		/// <summary>
		/// Remove all luggage weights from the compartments
		/// </summary>
		void RemoveAllLuggage();
        
		/// <summary>
		/// Remove all cargo weight from the compartments
		/// </summary>
		void RemoveAllCargo();

		/// <summary>
		/// Remove an explicit weight from a set cargo/luggage typed compartment. Exception if not possible
		/// </summary>
		/// <param name="weightToRemove">The weight to remove</param> 
		/// <param name="type">The type</param>
		void Remove(ASMass weightToRemove, CargoType type);

		/// <summary>
		/// Adds an explicit weight to a set cargo/luggage typed compartment. Exceptions if not possible
		/// </summary>
		/// <param name="weight">Weight to add</param> 
		/// <param name="type">Typed</param>
		/// <returns>Boolean representing the outcome</returns>
		bool SetWeight(ASMass weight, CargoType type);

		/// <summary>
		/// Calculates the total cargo and luggage weight
		/// </summary>
		/// <returns>ASMass</returns>
		ASMass TotalCargoLuggageWeight();

		/// <summary>
		/// Calculates the total cargo weight (only cargo type)
		/// </summary>
		/// <returns>ASMass</returns>
		ASMass TotalCargoWeight();

		/// <summary>
		/// Calculates the total luggage weight (only luggage type)
		/// </summary>
		/// <returns>ASMass</returns>
		ASMass TotalLuggageWeight();

		/// <summary>
		/// Calculates the total remaining cargo (luggage + cargo) capacity
		/// </summary>
		ASMass TotalRemainingCapacity();
	}
}
