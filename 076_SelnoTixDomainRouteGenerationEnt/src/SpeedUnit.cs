/*
 * Selects a speed unit; Knots, valued zero, is the default value.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
	public enum SpeedUnit
	{
		Knots,
		Mach,
		KilometerPrHour
	}
}
