/*
 * Builds navigation entities in memory and checks the parts of the model that need no database.
 * These are the latitude and longitude box filter, approach choice by a route's last point, ATC
 * route splitting, SID and STAR distances, and the codes that entities parse from their stored
 * text. Small factories create plain points, procedure points, Frankfurt with its runway, and
 * one-part procedures. The fixed points A, B and C lie on 50N at 10E, 9E and 8.8E, so a path A, B,
 * C runs west toward the runway.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASUnits.Length;
using Xunit;

namespace SelnoTix.Tests.NavigationDatabase
{
    /// <summary>
    /// Jobs of 009 that need no NAV2 database: filters, route parsing, procedure geometry and
    /// the entity model. Loading, repository queries and the id helpers read
    /// SQL Server.
    /// </summary>
    public class NavigationDatabaseTests
    {
        /// <summary>
        /// The magnetic variation text is the eighth argument; FIR, UIR and ICAO are fixed, and the
        /// identifier also serves as the name.
        /// </summary>
        static EPoint P(int id, string ident, double lat, double lon, string magVar = "") =>
            new EPoint(id, lat, lon, "EDGG", "EDUU", ident, "ED", magVar, "", ident);

        /// <summary>
        /// The default description code is E followed by three spaces, and the level fields stay
        /// empty.
        /// </summary>
        static ESIDSTARPoint SP(IPoint p, string descCode = "E   ") => new ESIDSTARPoint(p, "", "", "", descCode);

        static readonly EPoint A = P(11, "AAA", 50.0, 10.0), B = P(12, "BBB", 50.0, 9.0), C = P(13, "CCC", 50.0, 8.8);

        static (EAirport, ERunway) Frankfurt()
        {
            // E0020 gives Frankfurt a magnetic variation of 2.0, and the text 130 gives its
            // longest runway.
            var apt = new EAirport(1, P(1, "EDDF", 50.03, 8.57, "E0020"), true, "130", AirportTypeEnum.AIRPORT, "364", true, "FRA");
            // With a magnetic bearing of 250 and a variation of 2 east, the true bearing is 252.
            return (apt, new ERunway(P(2, "RW25C", 50.04, 8.58, "E0020"), apt, 250, 13000));
        }

        static ESIDSTAR Procedure(EAirport apt, ERunway rwy, int id, string ident, ESIDSTAR.SIDSTARType type,
            ESIDSTARPart.TransitionType transition, params ESIDSTARPoint[] points)
        {
            // The single part's id is the procedure id times ten, so 30 gives 300; the part gets
            // the runway and a path through the given points.
            var sidStar = new ESIDSTAR(id, apt, ident, ident, (int)type);
            var part = new ESIDSTARPart(id * 10, ident, 1, (int)transition, (int)ByATCType.NoReservation, 0);
            part.Runway.Add(rwy);
            part.Path = new ESIDSTARPath(part, points.ToList());
            sidStar.AddPart(part);
            return sidStar;
        }

        /// <summary>
        /// Converts a length to nautical miles so that distances compare as plain doubles.
        /// </summary>
        static double Nm(ASLength l) => l.In(new NauticalMile());

        [Fact]
        public void RepositoryBoxFilterHandlesTheDateLine()
        {
            // A at 10E lies between the longitudes 9 and 11; B at 9E falls outside 9.5 to 11 on
            // the next line.
            Assert.True(NavigationRepository.IsWithinLimits(A, 49, 11, 51, 9));
            Assert.False(NavigationRepository.IsWithinLimits(B, 49, 11, 51, 9.5));
            // A box from 170E eastwards across the date line to 170W.
            var east = P(3, "E", 0, 179.5);
            var west = P(4, "W", 0, -179.5);
            Assert.True(NavigationRepository.IsWithinLimits(east, -1, -170, 1, 170));
            Assert.True(NavigationRepository.IsWithinLimits(west, -1, -170, 1, 170));
            // 179.5E and 179.5W count as inside while A at 10E does not, so this range runs across
            // 180 rather than through 0.
            Assert.False(NavigationRepository.IsWithinLimits(A, -1, -170, 1, 170));
        }

        [Fact]
        public void ApproachesAreThoseStartingAtTheRoutesLastPoint()
        {
            var (apt, rwy) = Frankfurt();
            var viaC = Procedure(apt, rwy, 30, "I25C", ESIDSTAR.SIDSTARType.Approach, ESIDSTARPart.TransitionType.ILSApproach, SP(C), SP(rwy, "G  M"));
            var viaB = Procedure(apt, rwy, 31, "R25C", ESIDSTAR.SIDSTARType.Approach, ESIDSTARPart.TransitionType.RNAVApproach, SP(B), SP(rwy, "G  M"));
            var specifier = new ApproachSpecifier { DestinationAirport = apt };
            specifier.SetApproachCollection(viaC.GetAllSidStarWrappers().Concat(viaB.GetAllSidStarWrappers()).ToList());

            // The route ends at CCC, so only I25C, whose path starts at CCC, is offered; R25C
            // starts at BBB.
            var found = specifier.AvailableApproaches(new Route("AAA DCT CCC", "EDDM", "EDDF"), "RW25C", false).ToList();

            Assert.Equal(new[] { "I25C" }, found.Select(a => a.Identifier));
            Assert.Equal(ApproachCategory.Instrument, found[0].ApproachCategory);
            // An ILS transition gives Instrument, and an RNAV one gives Other.
            Assert.Equal(ApproachCategory.Other, viaB.GetAllSidStarWrappers().First().ApproachCategory);
        }

        [Fact]
        public void AtcRouteIsSplitWithoutSpeedLevelBlocksAndOuterDct()
        {
            var route = new Route("ANEKI/N0450F350 Y163 NATOR/N0440F360IFR UN850 TRA DCT", "EDDF", "LSZH");
            // Speed and level blocks after a slash, including the trailing IFR, are cut off, and
            // the final DCT is dropped.
            Assert.Equal(new[] { "ANEKI", "Y163", "NATOR", "UN850", "TRA" }, route.SplitAtcRouteIntoRouteParts(route.AtcRoute));
            Assert.Equal("TRA", route.LastPart);
            Assert.Empty(route.SplitAtcRouteIntoRouteParts("DCT"));
        }

        [Fact]
        public void StarDistancesAndConnectionToTheApproach()
        {
            var (apt, rwy) = Frankfurt();
            var star = new SidStarWrapper(Procedure(apt, rwy, 20, "AAA1A", ESIDSTAR.SIDSTARType.SimpleArrival,
                ESIDSTARPart.TransitionType.CompleteArrivalProcedure, SP(A), SP(B), SP(C)), rwy, A);
            var approach = new SidStarWrapper(Procedure(apt, rwy, 30, "I25C", ESIDSTAR.SIDSTARType.Approach,
                ESIDSTARPart.TransitionType.ILSApproach, SP(C), SP(rwy, "G  M")), rwy, C);

            double ab = A.Position.CalcDistanceTo(B.Position, false), bc = B.Position.CalcDistanceTo(C.Position, false);
            double cr = C.Position.CalcDistanceTo(rwy.Position, false);
            // The STAR's path ends at CCC, yet its distance also counts the leg from CCC to the
            // runway.
            Assert.Equal(ab + bc + cr, Nm(star.Distance), 6);
            // From the entry A to fix B is just the A-B leg.
            Assert.Equal(ab, Nm(star.DistanceToApproachFix(B)), 6);
            // From B to the end of the path is the B-C leg, without the runway leg.
            Assert.Equal(bc, Nm(star.GetIntermediateDistance(B)), 6);
            // Connected because the STAR ends at CCC, where the approach begins.
            Assert.True(star.IsStarConnectedToApproach(approach));

            star.AdditionalDistance = 5;
            // AdditionalDistance counts in nautical miles: the total grows by exactly 5 NM.
            Assert.Equal(ab + bc + cr + 5, Nm(star.Distance), 6);
            // Equals the distance to fix CCC plus the whole approach distance.
            Assert.Equal(Nm(star.DistanceToApproachFix(C)) + Nm(approach.Distance), Nm(star.CalculateNonConnectedStarApproachDistance(approach)), 6);
        }

        [Fact]
        public void SidPathEndsAtItsEnroutePointInTheLaterPart()
        {
            var (apt, rwy) = Frankfurt();
            var sid = new ESIDSTAR(40, apt, "BBB1A", "BBB1A", (int)ESIDSTAR.SIDSTARType.MultiDeparture);
            var runwayPart = new ESIDSTARPart(400, "BBB1A", 0, (int)ESIDSTARPart.TransitionType.RunwayTransition, (int)ByATCType.NoReservation, 0);
            runwayPart.Runway.Add(rwy);
            runwayPart.Path = new ESIDSTARPath(runwayPart, new List<ESIDSTARPoint> { SP(rwy), SP(C) });
            // The common part has no runway and runs BBB then AAA, after the runway part's RW25C
            // and CCC.
            var commonPart = new ESIDSTARPart(401, "BBB1A", 0, (int)ESIDSTARPart.TransitionType.DepartureCommonPart, (int)ByATCType.NoReservation, 0);
            commonPart.Path = new ESIDSTARPath(commonPart, new List<ESIDSTARPoint> { SP(B), SP(A) });
            sid.AddPart(runwayPart);
            sid.AddPart(commonPart);

            // BBB lies in the common part: the path stops there and leaves out AAA.
            Assert.Equal(new[] { "RW25C", "CCC", "BBB" }, new SidStarWrapper(sid, rwy, B).Path.Points.Select(p => p.Identifier));
        }

        [Fact]
        public void EntitiesReadTheirStoredCodes()
        {
            var (apt, rwy) = Frankfurt();
            Assert.Equal(2.0, apt.MagneticVariation);
            Assert.Equal(130, apt.LongestRunwayLength);
            Assert.Same(rwy, apt.Runways.Single());
            Assert.Equal(252.0, rwy.TrueBearing.Degree, 6);
            Assert.Equal(13000, rwy.Length.In(new Feet()), 6);

            var point = P(5, "XXX", 1, 2, "W0042");
            // W gives a negative value and the digits are tenths, so W0042 is -4.2.
            Assert.Equal(-4.2, point.MagneticVariation);
            point.SetMagneticVariation(4.25);
            // Setting 4.25 writes E with one decimal in four digits, 0042.
            Assert.Equal("E0042", point.MagneticVariationString);

            var vor = new EVHFNavaid(6, new EPoint(6, 1, 2, "", "", "FFM", "ED", "", "11420", "FRANKFURT"), (int)EVHFNavaid.VHFType.VOR);
            // The stored text 11420 reads as 114.2, which is the value divided by 100.
            Assert.Equal(114.2, vor.FrequencyValue, 6);
            Assert.True(NavigationUtility.PointsMatch(vor, P(7, "FFM", 3, 3)));
            // Matching goes by identifier in these cases: FFM matches at another position, while
            // XYZ fails only 0.001° away.
            Assert.False(NavigationUtility.PointsMatch(vor, P(8, "XYZ", 1.001, 2)));
        }

        [Fact]
        public void ProcedurePointFlagsComeFromTheDescriptionCode()
        {
            // In "G  M", the G flags the runway as a waypoint and the M flags the missed approach
            // point.
            var missedApproachPoint = SP(A, "G  M");
            Assert.True(missedApproachPoint.IsRunwayAsWaypoint);
            Assert.True(missedApproachPoint.IsMissedApproachPoint);
            Assert.False(missedApproachPoint.IsFirstLegOfMissedApproach);
            // The restriction joins the kind B with the two levels.
            Assert.Equal("BFL100FL080", new ESIDSTARPoint(A, "B", "FL100", "FL080", "E").LevelRestriction);

            var part = new ESIDSTARPart(1, "X", 1, 0, (int)ByATCType.Both, 0);
            var path = new ESIDSTARPath(part, new List<ESIDSTARPoint> { SP(A), SP(B) });
            // ByATC Both on the part makes every point ByAtcOnly.
            Assert.True(path.Points.All(p => p.ByAtcOnly));
            path.Last().LegType = ProcedureLegType.VectorsToManualTermination;
            part.Path = path;
            // The leg type is set on the path's last point before the path is assigned, and the
            // part reads it from there.
            Assert.True(part.IsLastLegManualTermination);
        }

        [Fact]
        public void GridMoraCellIndexAndShape()
        {
            var cell = new EGridMora(50, 8, "045");
            // A at 50N 10E has an index two higher than the cell at 50N 8E, one step for each
            // degree of longitude.
            Assert.Equal(EGridMora.GetGridMoraIndexFromPosition(A.Position) - 2, cell.Index);
            var shape = cell.GetSpatialShape();
            // The point 50.5N 8.5E lies in the cell's shape, and 51.5N 8.5E does not.
            Assert.True(shape.STIntersects(Microsoft.SqlServer.Types.SqlGeography.Point(50.5, 8.5, 4326)).Value);
            Assert.False(shape.STIntersects(Microsoft.SqlServer.Types.SqlGeography.Point(51.5, 8.5, 4326)).Value);
            // The cell at 90S 180W yields no shape.
            Assert.Null(new EGridMora(-90, -180, "000").GetSpatialShape());
        }
    }
}
