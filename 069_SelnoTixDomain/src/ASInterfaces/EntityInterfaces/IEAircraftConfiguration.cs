using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Mass and balance configuration: basic mass with its dry arm, the parameter sets, and load
	/// strategies.
	/// </summary>
	public interface IEAircraftConfiguration
	{
		ASMass BasicMass { get; set; }
		
		Measurement<IUnit> DryArm { get; set; }
		
		string Name { get; set; }

		int Id { get; set; }

		IEWeightParameters WeightParameters { get; set; }

		IENameParameters NameParameters { get; set; }

        /// <summary>
        /// Gets the fuel strategy type.
        /// </summary>
        /// <value>
        /// The fuel strategy type.
        /// </value>
		FuelStrategyType FuelStrategy { get; }

        /// <summary>
        /// Gets the pax load strategy.
        /// </summary>
        /// <value>
        /// The pax load strategy.
        /// </value>
		PaxLoadStrategyType PaxLoadStrategy { get; }

        /// <summary>
        /// Gets the cargo type.
        /// </summary>
        /// <value>
        /// The cargo type.
        /// </value>
		CargoStrategyType CargoStrategy { get; }


        /// <summary>
        /// Remark text for Item 18.
        /// </summary>
        string Remark18 { get; set; }

	}
}
