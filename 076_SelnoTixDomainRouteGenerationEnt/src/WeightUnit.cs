/*
 * Selects a weight unit; Pound, valued zero, is the default value.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
	public enum WeightUnit
	{
		Pound,
		Kilogram,
		Tonnes
	}
}
