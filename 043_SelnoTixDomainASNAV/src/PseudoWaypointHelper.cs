/*
 * Rewrites an ATC route by replacing coordinate-shaped tokens with the ICAO position string of the
 * matching waypoint from the list given at construction. GetAllPseudoWaypoints first strips
 * speed/level blocks and line breaks. It then wraps every token in '¤' separators and keeps only
 * regex hits that fill a whole token or come right before '/'. ReplacePseudoWaypoints looks up
 * each hit and substitutes it by plain string replacement.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASNAV
{
    public class PseudoWaypointHelper
    {
        /// <summary>
        /// Matches blocks such as "N0450F350" or "M082VFR": a speed letter and 3–4 digits, optional
        /// whitespace, then a level letter with 3–4 digits, or VFR.
        /// </summary>
        public const string SpeedFlightlevelBlockPattern = "[N|M|K]\\d{3,4}\\s?(([F|S]\\d{3,4})|(VFR))";

        private IEnumerable<IPoint> _waypoints;

        public PseudoWaypointHelper(IEnumerable<IPoint> allWaypoints)
        {
            _waypoints = allWaypoints;
        }

        public string ReplacePseudoWaypoints(string atcRoute)
        {
            // Null and empty routes both give an empty string.
            if (string.IsNullOrEmpty(atcRoute))
            {
                return string.Empty;
            }

            var pseudoWaypoints = GetAllPseudoWaypoints(atcRoute);


            var pseudoWaypointReplacedRoute = atcRoute;
            // A token that appears twice is listed twice, and the second replacement then finds
            // nothing left to change.
            foreach (var waypoint in pseudoWaypoints)
            {
                var latLonString = GetLatLonStringForPseudoWaypoint(waypoint).Trim();
                // When the lookup yields an empty string or the unchanged identifier, the route is
                // left as it is.
                if (!string.IsNullOrEmpty(latLonString) && latLonString != waypoint)
                {
                    pseudoWaypointReplacedRoute = pseudoWaypointReplacedRoute.Replace(waypoint, latLonString);
                }
            }

            return pseudoWaypointReplacedRoute;
        }

        private string GetLatLonStringForPseudoWaypoint(string pseudoWaypointIdentifier)
        {
            // Only a single exact identifier match is used. Zero or several matches return the
            // identifier itself, which the caller treats as "no replacement".
            var pseudoPoints = _waypoints.Where(w => w.Identifier == pseudoWaypointIdentifier).ToList();

            if (pseudoPoints.Count == 1)
            {
                return GetLatLonStringForWaypoint(pseudoPoints.First());
            }

            return pseudoWaypointIdentifier;
        }

        public static string GetLatLonStringForWaypoint(IPoint point)
        {
            if (point == null || point.Position == null)
            {
                return string.Empty;
            }

            return point.Position.ToIcaoString();
        }

        public static IEnumerable<string> GetAllPseudoWaypoints(string atcRoute)
        {
            var toBeReplaced = new List<string>();

            var atcString = RemoveCRLFFromATCString(RemoveAllSpeedFlightlevelFromAtcString(atcRoute));
            // "5020N DCT 5230N" becomes "¤5020N¤DCT¤5230N¤", so every token, including the first
            // and last, has a separator on each side.
            atcString = "¤" + atcString.Replace(" ", "¤") + "¤";

            // Accepted shapes include "5020N", "50N20", "N5020", "5N020", "H5020" and "5020H",
            // matched case-insensitively.
            string pattern = @"(\d{4}[NEWS])|(\d{2}[NEWS]\d{2})|([NEWS]\d{4})|(\d{1}[NEWS]\d{3})|(\d{1}[A-Z]\d{2}[NEWS])|(H\d{4})|(\d{4}H)";
            var mc = Regex.Matches(atcString, pattern, RegexOptions.IgnoreCase);

            if (mc == null || mc.Count == 0)
            {
                return toBeReplaced;
            }

            for (int i = 0; i < mc.Count; i++)
            {
                string match = mc[i].Value;
                int start = mc[i].Index;
                int end = start + mc[i].Length;
                // A match counts only if it starts a token and either ends it or is followed by
                // '/', so a pattern hit inside a longer word is ignored.
                if (start > 0 && atcString[start - 1] == '¤' && end < atcString.Length
                    && (atcString[end] == '¤' || atcString[end] == '/'))
                {
                    toBeReplaced.Add(match);
                }
            }

            return toBeReplaced;
        }

        public static string RemoveAllSpeedFlightlevelFromAtcString(string atcString)
        {
            if (string.IsNullOrEmpty(atcString))
            {
                return string.Empty;
            }

            // Removing a block leaves two spaces, which are collapsed. For example, "A N0450F350
            // B" becomes "A  B" and then "A B".
            return Regex.Replace(atcString, SpeedFlightlevelBlockPattern, "")
                .Replace("  ", " ")
                .Trim();
        }

        public static string RemoveCRLFFromATCString(string atcString)
        {
            string result = atcString;
            if (string.IsNullOrEmpty(result))
            {
                return string.Empty;
            }

            // "\r\n" is replaced before "\n", so a CRLF pair becomes one space rather than two.
            result = result.Replace("\r\n", " ");
            result = result.Replace("\n", " ");
            result = result.Replace("  ", " ");
            result = result.Replace("   ", " ");
            return result.Trim();
        }
    }
}
