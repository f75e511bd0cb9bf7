/*
 * Classifies a point on a generated route; Undefined is zero, the default.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
	public enum RouteNodeType
	{
		Undefined,
		Waypoint,
		NAVAid,
		SIDPoint,
		STARPoint,
		Runway,
		RunwayLiftoff,
		RunwayStart,
		RunwayLanding,
		RunwayEnd,
		AirportTerminal
	}
}
