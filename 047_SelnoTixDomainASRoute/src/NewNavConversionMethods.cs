/*
 * Extension methods that build a navigation database route from an ATC route string or from a
 * flight route, passing the departure and destination airports and the SID and STAR exclusions and
 * calculation settings through to the navigation manager.
 */
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using System;
using System.Collections.Generic;
using NavigationManager = SelnoTix.NavigationDatabase.Route.NavigationManager;

namespace SelnoTix.Domain.ASRoute
{
	public static class NewNavConversionMethods
	{
		public static SelnoTix.NavigationDatabase.Route.Route ConvertRoute(this NavigationManager manager, String atcRoute, IAirport depAirport,
			IAirport destAirport, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, 
			IESIDSTARCalculationSpecification sidStarCalculationSpecification )
		{			
			// The manager receives the airport identifiers, not the airport objects.
			return manager.CreateRoute(atcRoute, depAirport.Identifier, destAirport.Identifier, noUseSids, noUseStars, sidStarCalculationSpecification);
		}

		public static SelnoTix.NavigationDatabase.Route.Route ConvertRoute(this NavigationManager manager, EFlightRoute route, 
			Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, 
			IESIDSTARCalculationSpecification sidStarCalculationSpecification, bool withoutSIDSTAR = false)
		{
			// With withoutSIDSTAR set, the route's ATC string without SID and STAR is converted
			// instead; the airports come from the route's departure and destination.
			string atcRoute = route.ATCRoute;
			if (withoutSIDSTAR)
			{
				atcRoute = route.ATCRouteWithoutSIDSTAR;
			}
			IAirport depAirport = route.DepartureAirport.Airport;
			IAirport destAirport = route.DestinationAirport.Airport;
			
			return ConvertRoute(manager, atcRoute, depAirport, destAirport, noUseSids, noUseStars, sidStarCalculationSpecification);
		}
	}
}
