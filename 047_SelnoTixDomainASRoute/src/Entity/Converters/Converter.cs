using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASRoute.Entity.Converters
{
    public static class Converter
    {
        /// <summary>
        /// Every path of the airport's STARs with the given identifier in the navigation data valid at
        /// dateTime, one wrapper per runway and entry point; only the given runway's when one is given.
        /// </summary>
        public static List<SidStarWrapper> GetPossibleStars(IAirport airport, string starIdentifier, IRunway runway, DateTime dateTime)
        {
            var stars = NavigationDataManagerAccessor.Instance(dateTime, true).Repository.GetSTARListForAirport(airport);

            return (stars ?? Enumerable.Empty<NavigationDatabase.Entity.ESIDSTAR>())
                .Where(s => s.Identifier == starIdentifier)
                .SelectMany(s => s.GetAllSidStarWrappers())
                .OfType<SidStarWrapper>()
                .Where(w => runway == null || w.RunwayIdentifier == runway.Identifier)
                .ToList();
        }
    }
}
