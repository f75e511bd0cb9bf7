using SelnoTix.Utility.AtcRouteResolver.Models;
using System;
using System.Text.RegularExpressions;

namespace SelnoTix.Utility.AtcRouteResolver
{
    /// <summary>
    /// Speed/level tokens follow the AFTN encoding listed below.
    /// </summary>
    internal class AtcElementHandlerSpeedAltitude : AtcElementHandlerBase, IAtcElementHandlerSpeedAltitude
    {
        //https://www.skybrary.aero/index.php/Speed/Level_Encoding_in_AFTN_Flight_Plans
        //Speeds
        // Mmmm = Mach number (nearest hundredth of unit)
        // Knnnn = True airspeed in kilometres per hour
        // Nnnnn = True airspeed in knots
        //Titudes
        // Fnnn = Flight level in hundreds of feet (3 digits)
        // Annn = Altitude in hundreds of feet (3 digits)
        // VFR = VFR altitude
        // Snnnn = Standard metric level in tens of metres (4 digits)
        // Mmmmm = Altitude in metres (4 digits)

        //The following are all combined
        private static readonly Regex rexStandaloneSpeedAltitude = new Regex(@"^(?:[NK][0-9]{4}|M[0-9]{3})?(?:[FA][0-9]{3}|[SM][0-9]{4}|VFR)$", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        //Denotes when speed and/or altitude change mid-route.
        private static readonly Regex rexSpeedAltitudeChange = new Regex(@"/(?:[NK][0-9]{4}|M[0-9]{3})?(?:[FA][0-9]{3}|[SM][0-9]{4}|VFR)$", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        /// <summary>
        /// Starts at the token start or after a slash and must be followed by the trailing level,
        /// so it also finds a speed after a slash in an element such as POINT/N0450F350.
        /// </summary>
        private static readonly Regex rexSpeed = new Regex(@"(?<=^|/)(?:[NK][0-9]{4}|M[0-9]{3})(?=(?:[FA][0-9]{3}|[SM][0-9]{4}|VFR)$)", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        /// <summary>
        /// Anchored to the end, so only the trailing level counts. "M" with four digits is a metric
        /// altitude here, while "M" with three digits is a Mach speed.
        /// </summary>
        private static readonly Regex rexAltitude = new Regex(@"(?:[FA][0-9]{3}|[SM][0-9]{4}|VFR)$", RegexOptions.Compiled | RegexOptions.IgnoreCase);


        public bool ContainsSpeedAltitude(string atcItem)
        {
            if (string.IsNullOrEmpty(atcItem) == false)
            {
                if (rexStandaloneSpeedAltitude.IsMatch(atcItem) || rexSpeedAltitudeChange.IsMatch(atcItem))
                {
                    return true;
                }
            }
            return false;
        }

        public string ExtractAltitudeComponent(string atcItem)
        {
            string altitude = string.Empty;
            if (ContainsSpeedAltitude(atcItem))
            {
                MatchCollection matches = rexAltitude.Matches(atcItem);
                if (matches.Count > 0)
                {
                    // The last match is used, so the level at the end of the token wins.
                    altitude = matches[matches.Count - 1].Value;
                }
            }
            return altitude;
        }

        public string ExtractSpeedComponent(string atcItem)
        {
            string speed = string.Empty;
            if (ContainsSpeedAltitude(atcItem))
            {
                MatchCollection matches = rexSpeed.Matches(atcItem);
                if (matches.Count > 0)
                {
                    // The first match is the speed, because speed always comes before the level in
                    // the encoding.
                    speed = matches[0].Value;
                }
            }
            return speed;
        }

        public string RemoveSpeedAltitude(string atcItem)
        {
            string retStr = atcItem;

            // Flight rule tokens and tokens of four characters or less are left alone. For
            // example, "VFR" matches the standalone pattern and would otherwise be erased.
            if (string.IsNullOrEmpty(retStr) == false && AtcElementHandlerFlightRule.IsFlightRule(atcItem) == false && atcItem.Length > 4)
            {
                retStr = rexStandaloneSpeedAltitude.Replace(retStr, string.Empty);
                retStr = rexSpeedAltitudeChange.Replace(retStr, string.Empty);
            }
            return retStr;
        }
    }
}
