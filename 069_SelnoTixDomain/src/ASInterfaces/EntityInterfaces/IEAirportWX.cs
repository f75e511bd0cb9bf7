/*
 * Holds an airport's METAR, TAF and LTA texts as settable strings. Read-only members give its
 * identifier, a WXText, the pressure, the temperature in Celsius and the wind string.
 */
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	public interface IEAirportWX
	{
		string Identifier { get; }

		string MetarText { get; set; }

		string TafText { get; set; }

		string LtaText { get; set; }

        string WXText { get; }

		ASPressure Pressure { get; }

		double TemperatureC { get; }

		/// <summary>
		/// The wind, for instance 14020KT
		/// </summary>
		string WindString { get; }

	}
}
