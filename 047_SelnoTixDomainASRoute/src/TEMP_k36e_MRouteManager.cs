// TEMPORARY (k36e): throwaway stand-in so 036 builds until 047's MRouteManager.cs is back in the build. Delete then.
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using SelnoTix.Domain.ASInterfaces;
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
