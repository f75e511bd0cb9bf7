/*
 * Checks that NAT track messages are parsed into publications. The westbound and eastbound parsers
 * read validity, the flight-level band, tracks, route points, level lists and connecting routes. A
 * reference date given to each parser supplies the year that the message text omits. The manager
 * test runs inside the Installation environment. It writes both message files for today's date
 * into the NAT folder under the weather data path, reads them back and deletes the folder
 * afterwards.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using ASConfiguration;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack;
using SelnoTix.Domain.ASNAV.Mediator;
using SelnoTix.Domain.ASNAV.Mediator.Parsers;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.DomainASNAV
{
    /// <summary>
    /// Joining the Installation collection keeps these tests from running in parallel with the
    /// other tests that set up the application environment.
    /// </summary>
    [Collection(Installation.Collection)]
    public class NATTrackTests
    {
        /// <summary>
        /// A westbound NAT track message in two parts, as Shanwick publishes it.
        /// </summary>
        private static string Westbound(string date)
        {
            // Lines are joined with \n, and each part carries its own header and validity line.
            return string.Join("\n",
                "(NAT-1/2 TRACKS FLS 310/390 INCLUSIVE",
                date + "/1130Z TO " + date + "/1900Z",
                "PART ONE OF TWO PARTS-",
                "A 59/20 60/30 61/40 61/50 DARUB",
                "EAST LVLS NIL",
                "WEST LVLS 310 320 330 340",
                "EUR RTS WEST NIL",
                "NAR N464C N470C-",
                "END OF PART ONE OF TWO PARTS)",
                "(NAT-2/2 TRACKS FLS 310/390 INCLUSIVE",
                date + "/1130Z TO " + date + "/1900Z",
                "PART TWO OF TWO PARTS-",
                "B 5830/20 59/30 60/40 CUDDY",
                "EAST LVLS NIL",
                "WEST LVLS 350 360",
                "EUR RTS WEST NIL",
                "NAR NIL-",
                "END OF PART TWO OF TWO PARTS)");
        }

        // The parts of a message give one publication: validity and levels from the first
        // header, the tracks of all parts with their points and levels.
        [Fact]
        public void WestboundMessageGivesOnePublication()
        {
            // The reference date 10 Feb 2024 gives the year, so "FEB 13/1130Z" becomes 13 Feb 2024
            // 11:30.
            EWestboundNatTrackPublication publication = new MWestboundNATTrackParser(new DateTime(2024, 2, 10)).ParseFileContent(Westbound("FEB 13"));

            Assert.Equal(new DateTime(2024, 2, 13, 11, 30, 0), publication.OrganizedTrackMessageIdentifier.ValidFrom);
            Assert.Equal(new DateTime(2024, 2, 13, 19, 0, 0), publication.OrganizedTrackMessageIdentifier.ValidTo);
            Assert.Equal("Westbound NAT Tracks", publication.OrganizedTrackMessageIdentifier.Name);
            // The band comes from "FLS 310/390" in the first header.
            Assert.Equal(310, publication.MinimumFlightlevel);
            Assert.Equal(390, publication.MaximumFlightlevel);

            var tracks = publication.Tracks.ToArray();
            // Track A comes from part one and track B from part two, in message order.
            Assert.Equal(new[] { "A", "B" }, tracks.Select(t => t.Identifier.Name));
            var points = tracks[1].Route.RoutePointCollection.ToArray();
            Assert.Equal(new[] { "5830/20", "59/30", "60/40", "CUDDY" }, points.Select(p => p.Name));
            // "5830/20" means 58° 30' north, i.e. 58.5°, here compared in radians.
            Assert.Equal(58.5 * Math.PI / 180, points[0].Position.LatitudeInRadians, 9);
            // Its longitude 20 is read as west, giving 02000W.
            Assert.Equal("5830N02000W", points[0].Position.ToIcaoString());
            // A named fix such as CUDDY has no coordinates in the message, so its position is
            // null.
            Assert.Null(points[3].Position);
            // The east levels come first and the west levels second; "EAST LVLS NIL" gives an
            // empty list.
            var west = Assert.IsType<ENATTrackWestboundLevelDefinition>(tracks[0].LevelDefinitions[1]);
            Assert.Equal(new[] { 310, 320, 330, 340 }, west.Levels);
            Assert.Empty(tracks[0].LevelDefinitions[0].Levels);
            // Each connecting-route line is kept as text, with the trailing "-" of the NAR line
            // removed.
            Assert.Equal(new[] { "EUR RTS WEST NIL", "NAR N464C N470C" }, tracks[0].ConnectingRouteDefinitions.Select(c => c.Definition));
        }

        // The year comes from the parser's date, also across the turn of the year; a text
        // without a NAT message is refused.
        [Fact]
        public void EastboundYearAndRefusal()
        {
            string message = "(NAT-1/1 TRACKS FLS 320/400 INCLUSIVE\nDEC 31/2300Z TO JAN 01/0800Z\nPART ONE OF ONE PART-\nU DOTTY 5640/20 57/30 RESNO\nEAST LVLS 320 330\nWEST LVLS NIL\nNAR N79B-\nEND OF PART ONE OF ONE PART)";
            // The reference date 1 Jan 2025 places DEC 31 in 2024 and JAN 01 in 2025, so the
            // validity spans the turn of the year.
            EEastboundNatTrackPublication publication = new MEastboundNATTrackParser(new DateTime(2025, 1, 1)).ParseFileContent(message);
            Assert.Equal(new DateTime(2024, 12, 31, 23, 0, 0), publication.OrganizedTrackMessageIdentifier.ValidFrom);
            Assert.Equal(new DateTime(2025, 1, 1, 8, 0, 0), publication.OrganizedTrackMessageIdentifier.ValidTo);
            Assert.Equal(new[] { 320, 330 }, Assert.IsType<ENATTrackEastboundLevelDefinition>(publication.Tracks[0].LevelDefinitions[0]).Levels);

            // Assert.Throws needs the exact type, so refusal must raise plain Exception.
            Assert.Throws<Exception>(() => new MEastboundNATTrackParser(DateTime.UtcNow).ParseFileContent("no tracks today"));
        }

        // The manager reads the current messages of both directions from the weather data
        // folder's NAT folder.
        [Fact]
        public void ManagerReadsTheCurrentMessages()
        {
            using (var installation = new Installation())
            {
                // The NAT folder sits under the weather data path of the installed application
                // settings.
                string natFolder = Path.Combine(EApplication.GenericInstance.ApplicationSettings.WXDataPath.Path, "NAT");
                Directory.CreateDirectory(natFolder);
                try
                {
                    // The invariant culture with ToUpperInvariant gives the message form, e.g.
                    // "FEB 13", whatever the machine's culture.
                    string today = DateTime.UtcNow.ToString("MMM dd", CultureInfo.InvariantCulture).ToUpperInvariant();
                    File.WriteAllText(Path.Combine(natFolder, "westbound.txt"), Westbound(today));
                    // The level labels are swapped through the placeholder "EAST LVLX", so the
                    // west levels 310–340 appear under EAST LVLS in the eastbound file.
                    File.WriteAllText(Path.Combine(natFolder, "eastbound.txt"), Westbound(today).Replace("WEST LVLS", "EAST LVLX").Replace("EAST LVLS", "WEST LVLS").Replace("EAST LVLX", "EAST LVLS"));

                    IENATTrackPublication west = MNATTrackManager.Instance.GetWestboundNatTrackPublication();
                    IENATTrackPublication east = MNATTrackManager.Instance.GetEastboundNatTrackPublication();
                    // The parser year here comes from the current date, so the validity year
                    // matches this year.
                    Assert.Equal(DateTime.UtcNow.Year, west.OrganizedTrackMessageIdentifier.ValidFrom.Year);
                    Assert.Equal(2, west.Tracks.Count);
                    Assert.Equal("Eastbound NAT Tracks", east.OrganizedTrackMessageIdentifier.Name);
                    // After the swap, the eastbound track A carries the levels 310–340.
                    Assert.Equal(new[] { 310, 320, 330, 340 }, east.Tracks[0].LevelDefinitions.OfType<ENATTrackEastboundLevelDefinition>().Single().Levels);
                }
                finally
                {
                    // The folder is removed even when an assertion fails, so later runs start
                    // without stale messages.
                    Directory.Delete(natFolder, true);
                }
            }
        }
    }
}
