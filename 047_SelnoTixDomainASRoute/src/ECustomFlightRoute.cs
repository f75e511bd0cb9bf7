/*
 * Marks a flight route as custom and can link it to the route it came from, taking over that
 * route's original ATC route string.
 */
using System;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{
	public class ECustomFlightRoute : EFlightRoute
	{
		private EFlightRoute m_OriginalRoute;

		public ECustomFlightRoute(IFlightRouteController controller, String originalAtcRoute) : base(controller,
			originalAtcRoute)
		{
		}

		public ECustomFlightRoute(IAirport dep, IAirport dst, IFlightRouteController controller, String originalAtcRoute) : base(dep, dst,
			controller, originalAtcRoute)
		{
		}

		public EFlightRoute OriginalRoute
		{
			get { return m_OriginalRoute; }
			set
			{
				// A null assignment is ignored, keeping any earlier route and ATC string.
				if (value != null)
				{
					m_OriginalRoute = value;
					OriginalAtcRoute = m_OriginalRoute.OriginalAtcRoute;
				}
			}
		}
	}
}
