/*
 * Selects a length unit; Feet, valued zero, is the default value.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
	public enum LengthUnit
	{
		Feet,
		Meter,
		Kilometer,
		NauticalMile
	}
}
