/*
 * Carries the outcome of a grid MORA check for one route type: whether it was violated, plus error
 * and warning text.
 */
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Domain.ASFlight.Entity.GridMora
{
	public class GridMoraCalculationResult
	{
	    private SpecificRouteType RouteType { get; }

	    public GridMoraCalculationResult(SpecificRouteType routeType)
	    {
	        RouteType = routeType;
	    }

		public bool IsViolatingGridMora { get; set; }
		public string ErrorText { get; set; }
		public string GridMoraWarning { get; set; }
	}
}
