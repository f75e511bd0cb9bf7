/*
 * Carries an airport ICAO code together with five numbered frequency and text slots. These are the
 * same slots as in IEAdditionalAirportFrequencyInformation.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	public interface IEAdditionalInformation
	{
		string AirportICAOCode { get; set; }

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
