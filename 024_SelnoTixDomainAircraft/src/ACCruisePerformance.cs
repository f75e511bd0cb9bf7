using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.Aircraft
{
	/// <summary>
	/// Cruise speed and hourly fuel burn at one point of a cruise profile.
	/// </summary>
	public class ACCruisePerformance : IECruisePerformance
	{
		public ASLength Speed
		{
			get; set;
		}
		
		public ASMass FuelBurnPrHour
		{
			get; set;
		}
		/** Performance of aircraft
		 * @param Speed Speed in Knots
		 * @param FuelBurnPrHour The fuelburn is measurement in pound
		 */
		
		public ACCruisePerformance() {}
		
		public override string ToString()
		{
			return string.Format("Max speed: {0}, fuelburn pr. hour: {1}", Speed, FuelBurnPrHour.ToString());
		}

		public override bool Equals(object obj)
		{
			if (obj == null || obj.GetType() != GetType())
			{
				return false;
			}
			else
			{
				ACCruisePerformance other = (ACCruisePerformance) obj;
				
				// Compares with the unit types' == operators.
				if (other.FuelBurnPrHour == this.FuelBurnPrHour && other.Speed == this.Speed)
				{
					return true;
				}
			}
			
			return false;
		}
		
		public override int GetHashCode()
		{
			// Combines the hashes of Speed and FuelBurnPrHour; a null property counts as zero.
			int speedHash = object.ReferenceEquals(Speed, null) ? 0 : Speed.GetHashCode();
			int fuelHash = object.ReferenceEquals(FuelBurnPrHour, null) ? 0 : FuelBurnPrHour.GetHashCode();
			return unchecked(speedHash * 31 + fuelHash);
		}
	}
}
