/*
 * Holds five numbered slots of airport frequency and descriptive text, where FrequencyN goes with
 * TextN. IEAdditionalAirportInfo reaches these slots through its FrequencyInformation property.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Additional frequency information for an airport
	/// </summary>
	public interface IEAdditionalAirportFrequencyInformation
	{
		string Frequency1 { get; set; }

		string Text1 { get; set; }

		string Frequency2 { get; set; }

		string Text2 { get; set; }

		string Frequency3 { get; set; }

		string Text3 { get; set; }

		string Frequency4 { get; set; }

		string Text4 { get; set; }

		string Frequency5 { get; set; }

		string Text5 { get; set; }
	}
}
