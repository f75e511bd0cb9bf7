/*
 * Extends the flight route with a route type and variant and packs them, with the route name, into
 * a twelve-character FMS identifier that SetFMSId stores in FMSId. SetRouteType and
 * SetRouteVariant read single characters back out of such a string.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{
	public class ECompanyFlightRoute : EFlightRoute
	{
		public string RouteType { get; set; }
		public string RouteVariant { get; set; }

		public string ComputedFmsId
		{
			get
			{
				// The name is trimmed, padded to ten and cut to ten; type and variant keep one
				// character each, a space when empty, so "ABC", "A", "1" give "ABC       A1".
				var routeName = (RouteName?.Trim() ?? string.Empty).PadRight(10).Substring(0, 10);
				var routeType = (RouteType?.Trim() ?? string.Empty).PadLeft(1).Substring(0, 1);
				var routeVariant = (RouteVariant?.Trim() ?? string.Empty).PadLeft(1).Substring(0, 1);
				return routeName + routeType + routeVariant;
			}
		}

		public void SetFMSId()
		{
			FMSId = ComputedFmsId;
		}

		
		public ECompanyFlightRoute(IFlightRouteController controller, String originalAtcRoute) : base(controller,
			originalAtcRoute)
		{
		}

		public ECompanyFlightRoute(IAirport dep, IAirport dst, IFlightRouteController controller, String originalAtcRoute) : base(dep, dst,
			controller, originalAtcRoute)
		{

		}

		/// <summary>
		/// Returns the character at index 10, the type slot of the packed identifier, or empty for
		/// blank or shorter input; it only returns the value.
		/// </summary>
		public String SetRouteType(String FMSId)
		{
			String s = "";
			if(!String.IsNullOrWhiteSpace(FMSId) && FMSId.Length > 10)
			{
				s = FMSId.Substring(10, 1);
			}
			return s;
		}
		/// <summary>
		/// Same as SetRouteType for the variant slot at index 11.
		/// </summary>
		public String SetRouteVariant(String FMSId)
		{
			String s = "";
			if (!String.IsNullOrWhiteSpace(FMSId) && FMSId.Length > 11)
			{
				s = FMSId.Substring(11, 1);
			}

			return s;
		}
	}
}
