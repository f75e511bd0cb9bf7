// Stand-in back-end (see Program.cs): the route suggestions that the route domain (047) asks for.
// - US route service: the preferred routes of data/usroutes.txt (dep;dest;minFL;maxFL;route) for an airport pair,
//   the same for every user.
// - AMEXSY: the routes that the account's flight plans (data/amexsy_flightplans.txt) between two airports were
//   filed with before the departure time, newest first, one per route; the cruise level is that of the route's
//   leading speed/level group, the distance is left unknown (0).
using System;
using System.Linq;
using System.ServiceModel;
using System.Text.RegularExpressions;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using SelnoTix.Foundation.ASWebServices.USRouteServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class USRouteStandIn : IUSRoute
    {
        private readonly DataFiles m_Data;

        public USRouteStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public StoredRoute[] FindRoutes(string userName, string password, string departureAirport, string destinationAirport)
        {
            return m_Data.Rows("usroutes")
                .Where(r => r[0] == departureAirport && r[1] == destinationAirport)
                .Select(r => new StoredRoute { MinFlightLevel = int.Parse(r[2]), MaxFlightLevel = int.Parse(r[3]), Route = r[4] })
                .ToArray();
        }
    }

    public partial class AMEXSYStandIn
    {
        public AMEXSYStoredRoute[] GetAMEXSYRouteList(string userName, string password, string departureAirport, string destinationAirport, DateTime departureTime)
        {
            string ppsName = Account(userName, password);
            return FlightPlans()
                .Where(f => f.PPSName == ppsName && f.ATCDep == departureAirport && f.ATCDest == destinationAirport && !f.Cancelled && Departure(f) <= departureTime)
                .OrderByDescending(Departure)
                .GroupBy(f => f.ATCRoute)
                .Select(g =>
                {
                    string level = Regex.Match(g.Key, @"^[NMK]\d{3,4}(F\d{3}|S\d{4}|VFR)\b").Groups[1].Value;
                    return new AMEXSYStoredRoute { AdepId = departureAirport, DestId = destinationAirport, Route = g.Key, CruiseFL = level, FL = level, LastUsedDate = Departure(g.First()) };
                })
                .ToArray();
        }
    }
}
