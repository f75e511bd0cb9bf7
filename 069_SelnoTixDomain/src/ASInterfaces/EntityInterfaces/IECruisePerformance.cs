using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Cruise performance: speed and hourly fuel burn.
	/// </summary>
	public interface IECruisePerformance
    {
		/// <summary>
		/// Gets or sets the Speed of the cruise performance.
		/// </summary>
		ASLength Speed { get; set; }

		/// <summary>
		/// Gets or sets the Fuel used per hour at the cruise performance point.
		/// </summary>
		ASMass FuelBurnPrHour { get; set; }

		/// <summary>
		/// Equals and GetHashCode are redeclared, so equal results must give the same hash.
		/// </summary>
		string ToString();

        bool Equals(object obj);

		int GetHashCode();
	}
}
