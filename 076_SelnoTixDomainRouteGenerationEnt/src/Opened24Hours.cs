/*
 * Three-state answer; an unset field reads as Yes, valued zero, not Unknown.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
	public enum Opened24Hours
	{
		Yes,
		No,
		Unknown
	}
}
