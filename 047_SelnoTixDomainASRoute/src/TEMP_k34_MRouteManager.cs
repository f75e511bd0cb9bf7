// TEMPORARY (helper k34): minimal MRouteManager so that 036 compiles until 047's real MRouteManager lands.
// Delete this file when the real MRouteManager.cs is built.
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using SelnoTix.Domain.ASNAV;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASRoute
{
	public class MRouteManager
	{
		public List<EFlightRoute> GetCompanyRoutes(IEAircraft aircraft, DateTime departureTime,
			IAirport departureAirport, IAirport destinationAirport,
			IEFlightRules flightRules, string iRouteTo, IESIDSTARCalculationSpecification sidStarCalculationSpecification,
			Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, ASLog log = null)
		{
			return new List<EFlightRoute>();
		}
	}
}
