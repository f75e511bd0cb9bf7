/*
 * Describes a flight type as an enum value with short and long descriptions.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	public interface IEATCTypeOfFlight
	{
		IEATCTypeOfFlightEnum Type { get; set; }
		
		string ShortDescription { get; }
		
		string LongDescription { get; }
	}

    public enum IEATCTypeOfFlightEnum
	{
		ScheduledTransport,
		
		NonScheduledTransport,

		GeneralAviation,
		
		Military,

		Other,
		CALL = 5,
		FERRY = 6,
		IFR_FLIGHT = 7,
		Informational = 8,
		STATE = 9,
		Special = 10,
		SpecialMilitary = 11,
		/// <summary>
		/// Lifeguard to VitalFlight follow SpecialMilitary 11 and take 12 to 15; General is an
		/// alias with value 2, the same as GeneralAviation.
		/// </summary>
		Lifeguard,
		PrivateFlight,
		VIP,
		VitalFlight,
		General = GeneralAviation,
	}
}
