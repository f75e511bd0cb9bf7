/*
 * Tests the NAV2 look-up service built on Nav2.ConnectionString. It covers classifying route
 * elements, resolving airports and nav points, reading airways and procedures, and converting
 * points between RoutePoint and IATCRoutePoint. The Service property builds a service with no
 * user. So only the first test sees user-defined waypoints and airports: it installs user lines
 * and asks Instance for a time and a user. The class joins the installation collection, so it does
 * not run alongside other tests that change the installation.
 */
using System.Linq;
using NavLookup.Converter;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.NavLookup;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using Xunit;

namespace SelnoTix.Tests.NavLookupService
{
    /// <summary>129's look-up service over the NAV2 data set of <see cref="Nav2"/>, with the account's usernav.csv and userapt.csv.</summary>
    [Collection(Installation.Collection)]
    public class NavLookupTests
    {
        /// <summary>
        /// Builds a new instance on every read, so no test shares state through it.
        /// </summary>
        private static NavLookup.NavLookupService Service => new NavLookup.NavLookupService(Nav2.ConnectionString);

        [Fact]
        public void TheServiceForATime_WithTheUsersWaypointsAndAirports()
        {
            // The second argument is the user waypoint line; elsewhere it is passed as the named
            // userWaypoints argument. Its N49:55 gives the latitude checked below: 49 + 55/60 =
            // 49.9167.
            using (var installation = Nav2.Install("ZZZB;Hill Strip;49.5;9.5;2;900;20;ZZB;;EDGG\r\n", "MYWP1;ED;0;N49:55;E008:57;2;U;My point;;\r\n"))
            {
                var service = (NavLookup.NavLookupService)NavLookup.NavLookupService.Instance(Nav2.ValidTime, installation.User);
                Assert.Equal(Nav2.ConnectionString, service.ConnString);
                Assert.True(service.IsUserDefinedWaypoint("MYWP1"));
                RoutePoint waypoint = Assert.Single(service.GetUserDefinedWaypoint("MYWP1"));
                Assert.Equal(49.9167, waypoint.Latitude, 3);
                // The plain GetAirport does not find the user airport ZZZB. The same object seen
                // as IPPS8NavLookupService returns it, with the 49.5 latitude of the user line, so
                // the two views answer differently.
                Assert.Null(service.GetAirport("ZZZB"));
                Assert.Equal(49.5, ((IPPS8NavLookupService)service).GetAirport("ZZZB").Lat, 3);
            }
        }

        [Fact]
        public void ClassifiesRouteElements()
        {
            var service = Service;
            Assert.True(service.IsAirway("UL975"));
            Assert.False(service.IsAirway("ANEKI"));
            Assert.True(service.IsSID("ANEK1A", "EDDF"));
            Assert.False(service.IsSID("ANEK1A", "EDDM"));
            Assert.True(service.IsSTAR("MIQ1A", "EDDM"));
            Assert.True(service.IsWaypoint("TABUM"));
            // a service without a user knows no user-defined waypoints
            Assert.False(service.IsUserDefinedWaypoint("TABUM"));
            Assert.True(service.IsValid(Nav2.ValidTime));
        }

        [Fact]
        public void ResolvesAirportsAndNavPoints()
        {
            var service = Service;
            RoutePoint airport = service.GetAirport("EDDF");
            Assert.Equal(PointType.Airport, airport.Type);
            Assert.Equal(50.033, airport.Latitude, 3);
            Assert.Equal(PointType.VOR, Assert.Single(service.GetNavPoint("FFM")).Type);
            Assert.Equal("EDMM", Assert.Single(service.GetNavPoint("TABUM")).FIR);
            Assert.Empty(service.GetNavPoint("NOWHERE"));
        }

        [Fact]
        public void AnAirwayIsGivenAsDirectedPortions()
        {
            var airway = Service.GetAirway("UL975");
            Assert.Contains(airway.DirectedRoutePortions, p => p.ConnectedPoints.Select(x => x.Identifier).SequenceEqual(new[] { "FFM", "ANEKI", "TABUM", "MIQ" }));
            // the airway's points are read as plain points: their type is left to a look-up
            Assert.All(airway.DirectedRoutePortions.SelectMany(p => p.ConnectedPoints), p => Assert.Equal(PointType.Unknown, p.Type));
            // An unknown airway still yields an airway object, with no portions rather than null,
            // since reading DirectedRoutePortions must not fail.
            Assert.Empty(Service.GetAirway("UL976").DirectedRoutePortions);
        }

        [Fact]
        public void ProceduresAsPaths()
        {
            var sid = Assert.Single(Service.GetSid("ANEK1A", "ANEKI", "EDDF", "RW25C"));
            Assert.Equal("ANEKI", sid.Points.Last().Identifier);
            var star = Assert.Single(Service.GetStar("MIQ1A", "TABUM", "EDDM", "RW26R"));
            Assert.Equal("TABUM", star.Points.First().Identifier);
        }

        [Fact]
        public void PointsConvertBothWays_AndAirportsHaveADisplayName()
        {
            var vor = new RoutePoint { Identifier = "FFM", Type = PointType.VOR, Source = PointSource.Airway, Latitude = 50, Longitude = 8 };
            IATCRoutePoint domain = NavLookupConverter.ConvertATCRoutePoint(vor);
            Assert.Equal(NavPointType.Navaid, domain.Type);
            Assert.Equal(NavPointSource.Airway, domain.Source);
            Assert.Equal(PointSource.Airway, NavLookupConverter.ConvertATCRoutePoint(domain).Source);
            Assert.Null(NavLookupConverter.ConvertATCRoutePoint((RoutePoint)null));
            // DisplayName joins ICAO code, IATA code and name; in this data set the name field
            // holds EDDF.
            Assert.Equal("Airport ICAO: EDDF, Airport IATA: FRA, Airport Name: EDDF",
                SelnoTix.Domain.ASRoute.NavigationDataManagerAccessor.Instance(Nav2.ConnectionString).Repository.Airports.First(a => a.Identifier == "EDDF").DisplayName());
        }
    }
}
