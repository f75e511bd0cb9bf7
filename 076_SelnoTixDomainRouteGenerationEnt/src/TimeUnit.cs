/*
 * Selects a time unit; Seconds, valued zero, is the default value.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
	public enum TimeUnit
	{
		Seconds,
		Minutes,
		Hours
	}
}
