// TEMP (k56): throwaway stand-in for 047's MRouteManager until helper k47's real one is merged; delete then.
using System;
using System.Collections.Generic;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRoute
{
    public class MRouteManager : IMRouteManager
    {
        internal MRouteManager(IUser user) { User = user; }
        public static MRouteManager CreateManagerInstance(IUserSpecificManagersRepository owner) => new MRouteManager(owner.User);
        public IUser User { get; }
        public SelnoTix.Domain.ASRoute.Mediator.MCompanyRouteRepository GetCompanyRouteRepository(IUser user) => null;
        public Type EntityType => typeof(EFlightRoute);
        public List<EFlightRoute> GetCompanyRoutes(IEAircraft aircraft, DateTime departureTime, IAirport departureAirport, IAirport destinationAirport,
            IEFlightRules flightRules, string iRouteTo, IESIDSTARCalculationSpecification sidStarCalculationSpecification,
            Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars) => new List<EFlightRoute>();
        public List<IELegacyRoute> GetCFMURoutes(IAirport departureAirport, IAirport destinationAirport, IEAircraft aircraft, IEFlightRules flightRules, IEATCTypeOfFlight flightType, int flightlevel, DateTime departureTime, int maxNumberOfRoutes) => throw new NotImplementedException();
        public List<IELegacyRoute> GetRecentlyFiledRoutes(SelnoTix.Domain.ASInterfaces.LogicInterfaces.IRouteValidator validator, string departureAirport, string destinationAirport, IUser user, int flightlevel, DateTime departureTime, IEAircraft aircraft) => throw new NotImplementedException();
        public List<IELegacyRoute> GetUSRoutes(IAirport departureAirport, IAirport destinationAirport) => throw new NotImplementedException();
        public void Clean() { }
    }
}
