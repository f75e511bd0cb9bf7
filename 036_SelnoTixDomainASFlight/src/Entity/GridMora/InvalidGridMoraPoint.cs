/*
 * Records one grid MORA violation: the leg between two resolved route points, the violation and
 * the flight level.
 */
using SelnoTix.Domain.ASFlight.Mediator.GridMora;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;

namespace SelnoTix.Domain.ASFlight.Entity.GridMora
{
	public class InvalidGridMoraPoint
	{
		public ResolvedATCRoutePoint FromPoint { get; set; }
		public ResolvedATCRoutePoint ToPoint { get; set; }
		public GridMoraViolation GridMora { get; set; }
		public int FlightLevel { get; set; }
	}
}
