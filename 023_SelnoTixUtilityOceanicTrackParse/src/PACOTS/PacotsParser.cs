/*
 * Turns a text holding Pacific track messages into PacotsTrack objects, one for each message
 * found. ParsePacots cuts the text into message bodies. ParseTrack splits each body into trimmed,
 * non-empty lines: the header gives the id, the next line the validity, the lines before any RTS/
 * or RMK/ line the main route, then the connecting routes up to RMK/, then the remarks.
 * ParseValidity and ParseRoute add their problems to one error list per track, and that list alone
 * decides IsValid. GetPosition reads coordinates itself and asks the look-up service for every
 * other element.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Geography.Calculations;
using SelnoTix.Utility.ATCRoute;
using SelnoTix.Utility.OceanicTrackParser.Entities;
using SelnoTix.Utility.OceanicTrackParser.General;
using SelnoTix.Utility.OceanicTrackParser.PACOTS.Entities;

namespace SelnoTix.Utility.OceanicTrackParser.PACOTS
{
    /// <summary>
    /// Reads the Pacific track messages of a text: each "(TDM TRK &lt;id&gt; &lt;version&gt;" up to its closing bracket,
    /// a line with the validity ("yyMMddHHmm yyMMddHHmm", UTC), the route lines, then the connecting routes after
    /// "RTS/" (one a line) and the remarks after "RMK/". Route elements are latitude/longitude (45N160E, 4530N16000E)
    /// or fixes, whose position the look-up service gives; a track with an element of unknown position is invalid.
    /// </summary>
    public class PacotsParser
    {
        /// <summary>
        /// Gives degrees with optional minutes for each axis: two latitude digits and three
        /// longitude digits. For example, 4530N16000E has minutes 30 and 00, while 45N160E has
        /// none. The anchors make the whole element match or nothing.
        /// </summary>
        private static readonly Regex s_Coordinate = new Regex(@"^(\d{2})(\d{2})?([NS])(\d{3})(\d{2})?([EW])$");
        private readonly INavLookupService m_NavLookupService;

        public PacotsParser(INavLookupService navLookupService)
        {
            m_NavLookupService = navLookupService;
        }

        public List<PacotsTrack> ParsePacots(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return new List<PacotsTrack>();
            }
            // Each match runs from "(TDM TRK" to the first ')' after it; the bracket may be absent
            // at the end of the text. No messages gives an empty list.
            return Regex.Matches(text, @"\(TDM TRK [^)]*\)?").Cast<Match>().Select(m => ParseTrack(m.Value)).ToList();
        }

        private PacotsTrack ParseTrack(string body)
        {
            var errors = new List<string>();
            // Splitting on '\n' and trimming each line also drops a trailing '\r'. Blank lines are
            // removed, so the indexes below count only lines with content. Every match begins with
            // the header, so lines[0] always exists.
            var lines = body.Trim().TrimStart('(').TrimEnd(')').Split('\n').Select(l => l.Trim()).Where(l => l.Length > 0).ToList();
            string[] header = lines[0].Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            // The header words are TDM, TRK, then the id; with fewer than three words the id is
            // empty.
            string id = header.Length > 2 ? header[2] : string.Empty;
            var track = new PacotsTrack
            {
                Body = body,
                Identifier = new OrganizedTrackIdentifier { Identifier = id, Name = "TRK " + id },
                Validity = ParseValidity(lines.Count > 1 ? lines[1] : string.Empty, errors),
                PostRouteInfo = new PostRouteInfo()
            };

            // Index 2 skips the header and validity lines. The three loops below share i, so each
            // section starts where the previous one stopped, and their order matters.
            int i = 2;
            var routeLines = new List<string>();
            for (; i < lines.Count && !lines[i].StartsWith("RTS/") && !lines[i].StartsWith("RMK/"); i++)
                routeLines.Add(lines[i]);
            track.Route = ParseRoute(string.Join(" ", routeLines), errors);
            // Each line from here up to the first RMK/ line becomes its own connecting route,
            // whether or not it starts with RTS/.
            for (; i < lines.Count && !lines[i].StartsWith("RMK/"); i++)
                track.PostRouteInfo.AdditionalRoutes.Add(ParseRoute(lines[i].StartsWith("RTS/") ? lines[i].Substring(4) : lines[i], errors));
            // All remaining lines are remarks, with a leading RMK/ cut off.
            for (; i < lines.Count; i++)
                track.PostRouteInfo.RemarkLines.Add(lines[i].StartsWith("RMK/") ? lines[i].Substring(4) : lines[i]);

            // A track whose main route has no elements is invalid even if every other part parsed.
            if (!track.Route.RouteItems.Any())
                errors.Add("Track " + id + " has no route");
            track.IsValid = !errors.Any();
            track.ValidationText = string.Join(Environment.NewLine, errors);
            return track;
        }

        private static TrackValidity ParseValidity(string line, List<string> errors)
        {
            var validity = new TrackValidity();
            string[] times = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            // Exactly two space-separated times are needed. Otherwise both values stay
            // DateTime.MinValue and the track is marked invalid.
            if (times.Length == 2 && TryParseTime(times[0], out DateTime from) && TryParseTime(times[1], out DateTime to))
            {
                validity.ValidFrom = from;
                validity.ValidTo = to;
            }
            else
            {
                errors.Add("Validity not readable: " + line);
            }
            return validity;
        }

        private static bool TryParseTime(string text, out DateTime time)
        {
            // The time is read as UTC with the invariant culture, so the result does not depend on
            // the machine's time zone or culture.
            return DateTime.TryParseExact(text, "yyMMddHHmm", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal, out time);
        }

        private PacotsRoute ParseRoute(string routeString, List<string> errors)
        {
            var route = new PacotsRoute { RouteString = routeString.Trim() };
            foreach (string element in route.RouteString.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                Position position = GetPosition(element);
                if (position == null)
                    errors.Add("Unknown route element: " + element);
                // an unknown element keeps its place with an empty position; the track is invalid
                route.RouteItems.Add(new PacotsRouteItem { Identifier = element, Position = position ?? new Position() });
            }
            return route;
        }

        private Position GetPosition(string element)
        {
            Match m = s_Coordinate.Match(element);
            if (m.Success)
            {
                // Minutes become fractions of a degree, and S or W negate. For example,
                // 4530N16000W gives 45 + 30/60 = 45.5 latitude and -160 longitude.
                double lat = int.Parse(m.Groups[1].Value) + (m.Groups[2].Success ? int.Parse(m.Groups[2].Value) / 60.0 : 0);
                double lon = int.Parse(m.Groups[4].Value) + (m.Groups[5].Success ? int.Parse(m.Groups[5].Value) / 60.0 : 0);
                return new Position { Latitude = m.Groups[3].Value == "S" ? -lat : lat, Longitude = m.Groups[6].Value == "W" ? -lon : lon };
            }
            // A navigation point is tried first, taking the first one when there are several; an
            // airport is tried only when no navigation point is found. With no look-up service,
            // every element that is not a coordinate counts as unknown.
            var point = m_NavLookupService?.GetNavPoint(element)?.FirstOrDefault() ?? m_NavLookupService?.GetAirport(element);
            return point == null ? null : new Position { Latitude = point.Lat, Longitude = point.Lon };
        }
    }
}
