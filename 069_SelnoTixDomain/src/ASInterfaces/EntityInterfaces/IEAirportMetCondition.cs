using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Container for metcodition information extracted from a TAF or METAR
	/// </summary>
	public interface IEAirportMetCondition
	{
		/// <summary>
		/// Temperature in Celcius
		/// </summary>
		double TemperatureC { get; }

		/// <summary>
		/// The pressure
		/// </summary>
		ASPressure Pressure { get; }

		/// <summary>
		/// The wind, for instance 14020KT
		/// </summary>
		string WindString { get; }

		/// <summary>
		/// The wind direction
		/// </summary>
		ASAngle WindDirection { get; }

		/// <summary>
		/// The wind speed
		/// </summary>
		double WindSpeed { get; }
	}
}
