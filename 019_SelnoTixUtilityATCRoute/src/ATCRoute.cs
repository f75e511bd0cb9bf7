/*
 * Holds an ordered list of route points and a fixed route string, both filled only through the
 * internal Add and AddFixedRoute and read through Route and FixedATCroute.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.ATCRoute
{
	/*
	 * This is a Data Transfer Object
	 * */
	public class ATCRoute
	{
		private List<ATCRoutePoint> points;
		private string _FixedATCRoute;

		public ATCRoute()
		{
			points = new List<ATCRoutePoint>();
			_FixedATCRoute = "";
		}

		public IEnumerable<ATCRoutePoint> Route
		{
			get { return points; }
		}

		internal void Add(ATCRoutePoint np)
		{
			points.Add(np);
		}

		public string FixedATCroute
		{
			get { return _FixedATCRoute; }
			private set { }
		}

		internal void AddFixedRoute(string route)
		{
			_FixedATCRoute = route;
		}
	}
}
