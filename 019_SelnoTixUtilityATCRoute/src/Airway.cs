/*
 * Wraps a linked list of route points, either empty or filled from the given sequence in order;
 * only the class itself can replace the list.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.ATCRoute
{
	public class Airway : IAirway
	{
		public Airway()
		{
			Points = new LinkedList<IATCRoutePoint>();
		}
		public Airway(IEnumerable<IATCRoutePoint> points)
		{
			Points = new LinkedList<IATCRoutePoint>(points);
		}
		public LinkedList<IATCRoutePoint> Points
		{
			get; private set;
		}
	}
}
