/*
 * Static helpers for ATC route text. They provide regular expressions for speed-and-level blocks:
 * a speed letter N, M or K with digits, then an F or S level or VFR. Routines strip such blocks or
 * read the level from a leading one, and others normalise line breaks and convert between flight
 * levels and metric altitudes. GetUniqueRoute gathers the in-route change blocks by position,
 * keeps those that change the level noticeably or switch between F and S levels, cuts out the rest
 * from the back and normalises the spacing.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text.RegularExpressions;

namespace SelnoTix.Business.Logic.Aviation.Route
{
    [SuppressMessage("ReSharper", "MemberCanBePrivate.Global")]
    [SuppressMessage("ReSharper", "UnusedMethodReturnValue.Local")]
    public class Parsing
    {
        /// <summary>
        /// Each Initial pattern differs from its counterpart only by the ^ anchor, which limits it
        /// to a block at the very start of the string.
        /// </summary>
        public const string InitialSpeedFlightlevelBlockPattern = @"^[N|M|K]\d{3,4}\s?(([F|S]\d{3,4})|(VFR))";
        public const string SpeedFlightlevelBlockPattern = @"[N|M|K]\d{3,4}\s?(([F|S]\d{3,4})|(VFR))";
        public const string SpeedBlockPattern = @"[N|M|K]\d{3,4}";
        public const string FlightlevelBlockPattern = @"[F|S]\d{3,4}";
        public const string IFRChangeSpeedFlightlevelBlockPattern = @"[N|M|K]\d{3,4}\s?([F|S]\d{3,4})\s?IFR";
        public const string VFRSpeedFlightlevelBlockPattern = @"[N|M|K]\d{3,4}\s?VFR";
        /// <summary>
        /// The Change patterns allow a leading slash and tie digits to units. Standard N speeds
        /// take an F level of exactly three digits, metric K speeds four digits with an S level of
        /// four, Mach M speeds an F level of three. Group 2 holds the F or S level and group 3
        /// holds VFR.
        /// </summary>
        public const string ChangeStandardSpeedFlightlevelBlockPattern = @"\/?N\d{3,4}((F\d{3})|(VFR))";
        public const string InitialStandardSpeedFlightlevelBlockPattern = @"^\/?N\d{3,4}((F\d{3})|(VFR))";
        public const string ChangeMetricSpeedFlightlevelBlockPattern = @"\/?K\d{4}((S\d{4})|(VFR))";
        public const string InitialMetricSpeedFlightlevelBlockPattern = @"^\/?K\d{4}((S\d{4})|(VFR))";
        public const string ChangeMachNumberSpeedFlightlevelBlockPattern = @"\/?M\d{3,4}((F\d{3})|(VFR))";
        public const string InitialMachNumberSpeedFlightlevelBlockPattern = @"^\/?M\d{3,4}((F\d{3})|(VFR))";
        public const string ChangeSpeedFlightlevelBlockPattern = @"\/?[M|N|K]\d{3,4}(([F|S]\d{3,4})|(VFR))";

        /// <summary>
        /// Removes only a block at the very start, then turns each double space into one and trims,
        /// e.g. "N0450F350 PNT A1" gives "PNT A1".
        /// </summary>
        public static string RemoveSpeedFlightlevelFromStartOfAtcString(string atcString)
        {
            if (string.IsNullOrEmpty(atcString))
            {
                return string.Empty;
            }
            return
                Regex.Replace(atcString, InitialSpeedFlightlevelBlockPattern, "").Replace("  ", " ").Trim();
        }

        /// <summary>
        /// Removes blocks anywhere, e.g. "PNT N0450F350 A1" leaves "PNT  A1", whose double space is
        /// then closed to "PNT A1".
        /// </summary>
        public static string RemoveAllSpeedFlightlevelFromAtcString(string atcString)
        {
            if (string.IsNullOrEmpty(atcString))
            {
                return string.Empty;
            }
            return Regex.Replace(atcString, SpeedFlightlevelBlockPattern, "").Replace("  ", " ").Trim();
        }

        /// <summary>
        /// Returns the level part of a leading speed/level block, e.g. "N0450F350 ABC" gives
        /// "F350" and "K0830S1130 ABC" gives "S1130". Mach and metric checks run in turn, the later
        /// match overwriting the earlier.
        /// </summary>
        public static string GetInitialFlightlevelFromATCString(string atcString)
        {
            var retVal = string.Empty;

            //handling of change speed and flightlevel items in atc route

            //N436F100
            //standard
            var matches = Regex.Matches(atcString, InitialStandardSpeedFlightlevelBlockPattern);
            // The anchored patterns can match at most once, so a count of one means a leading
            // block. Group 2 is the level, which is empty for a VFR block, so "N0450VFR PNT" gives
            // an empty string.
            if (matches.Count == 1)
            {
                retVal = matches[0].Groups[2].Value;
                return retVal;
            }
            //machnumber
            matches = Regex.Matches(atcString, InitialMachNumberSpeedFlightlevelBlockPattern);
            if (matches.Count == 1)
            {
                retVal = matches[0].Groups[2].Value;
            }
            //metric
            matches = Regex.Matches(atcString, InitialMetricSpeedFlightlevelBlockPattern);
            if (matches.Count == 1)
            {
                retVal = matches[0].Groups[2].Value;
            }

            return retVal;
        }

        /// <summary>
        /// Line feeds and carriage returns each become a space, so a CR LF pair first turns into
        /// two spaces; the following replacements shrink space runs, e.g. "PNT\r\nA1" gives "PNT
        /// A1".
        /// </summary>
        public static string RemoveCRLFFromATCString(string atcString)
        {
            var retVal = atcString;
            if (string.IsNullOrEmpty(retVal))
            {
                return string.Empty;
            }
            retVal = retVal.Replace("\n", " ");
            retVal = retVal.Replace("\r", " ");
            retVal = retVal.Replace("\r\n", " ");
            retVal = retVal.Replace("    ", " ");
            retVal = retVal.Replace("   ", " ");
            retVal = retVal.Replace("  ", " ");
            return retVal.Trim();
        }

        /// <summary>
        /// Multiplies by 10, converts meters to feet with 3.2808 and divides by 100 for a flight
        /// level, so the argument is read in tens of meters, as in an S1130 level. 1130 gives
        /// 370.73, truncated to 370.
        /// </summary>
        public static int GetFlightlevelFromAltitudeMeter(int altitudeMeter)
        {
            return (int) (3.2808*altitudeMeter*10/100);
        }

        /// <summary>
        /// The reverse conversion, returning tens of meters truncated: 370 gives 1127. A round trip
        /// can lose one unit, since 1127 converts back to 369.
        /// </summary>
        public static int GetAltitudeMeters(int flightlevel)
        {
            return (int) (0.3048*flightlevel*100/10);
        }

        /// <summary>
        /// Strips the unit letter and parses the rest without unit conversion, so "F350" gives 350
        /// and "S1130" gives 1130. Any other text gives 0, including "FL350", whose remainder
        /// "L350" does not parse. The letter test is case-sensitive.
        /// </summary>
        public static int FlightlevelStringToInt(string flightlevel)
        {
            int tmpInt;
            if (flightlevel.StartsWith("F") && int.TryParse(flightlevel.Replace("F", ""), out tmpInt))
            {
                return tmpInt;
            }
            if (flightlevel.StartsWith("S") && int.TryParse(flightlevel.Replace("S", ""), out tmpInt))
            {
                return tmpInt;
            }
            return 0;
        }

        /// <summary>
        /// A matched change block with its position, text and a Remove flag that starts true;
        /// GetUniqueRoute clears the flag for blocks that must stay, and Length sets how much text
        /// is cut.
        /// </summary>
        private class RemoveListItem
        {
            private int pIndex = -1;
            private string pTextValue = string.Empty;
            private bool pRemove = true;

            public RemoveListItem(int index, string textValue)
            {
                this.Index = index;
                this.TextValue = textValue;
            }

            public int Index
            {
                get { return pIndex; }
                set { pIndex = value; }
            }

            public string TextValue
            {
                get { return pTextValue; }
                set { pTextValue = value; }
            }

            public bool Remove
            {
                get { return pRemove; }
                set { pRemove = value; }
            }

            public int Length
            {
                get { return pTextValue.Length; }
            }
        }

        /// <summary>
        /// Drops speed-and-level change blocks that leave the level practically unchanged. The
        /// given level is the first comparison level and its letter the first unit. A block stays
        /// when its level differs from the comparison level by more than 60, which then becomes the
        /// new one, or when it switches between F and S. With "F350" and "N0450F350 PNT N0450F360
        /// A1 N0450F430 PNT2", 350 and 360 go and 430 stays, giving "PNT A1 N0450F430 PNT2".
        /// </summary>
        public static string GetUniqueRoute(string atcRoute, string flightlevel)
        {
            var compareFlightlevel = FlightlevelStringToInt(flightlevel);
            // Keys are match positions, so blocks are visited in text order. The three patterns
            // need different letters after the optional slash, so Add never meets a duplicate key.
            var removeList = new SortedList<int, RemoveListItem>();
            var ifrVfrPossition = string.Empty;
            var retVal = atcRoute;
            //determine first possition
            if (flightlevel.ToUpper().StartsWith("F"))
            {
                ifrVfrPossition = "F";
            }
            if (flightlevel.ToUpper().StartsWith("S"))
            {
                ifrVfrPossition = "S";
            }

            //search for speed flight level items and check if found flight level equals to result flight level
            //and remove if flight level is changed in route
            //standard
            var matches = Regex.Matches(retVal, ChangeStandardSpeedFlightlevelBlockPattern);
            if (matches.Count > 0)
            {
                foreach (Match match in matches)
                {
                    removeList.Add(match.Index, new RemoveListItem(match.Index, match.Value));
                }
            }
            //machnumber
            matches = Regex.Matches(retVal, ChangeMachNumberSpeedFlightlevelBlockPattern);
            if (matches.Count > 0)
            {
                foreach (Match match in matches)
                {
                    removeList.Add(match.Index, new RemoveListItem(match.Index, match.Value));
                }
            }
            //metric
            matches = Regex.Matches(retVal, ChangeMetricSpeedFlightlevelBlockPattern);
            if (matches.Count > 0)
            {
                foreach (Match match in matches)
                {
                    removeList.Add(match.Index, new RemoveListItem(match.Index, match.Value));
                }
            }

            for (int i = 0; i <= removeList.Count - 1; i++)
            {
                var itemValue = removeList.Values[i].TextValue;
                var fl = 0;
                int x;
                // fl takes the digits after the first F. For a VFR block, the F of VFR is followed
                // by R, the parse fails and fl stays 0, so against a comparison level above 60 the
                // block is kept and resets that level to 0. An S level is converted from tens of
                // meters, e.g. K0830S1130 counts as level 370.
                if (itemValue.IndexOf("F", System.StringComparison.Ordinal) >= 0 &&
                    int.TryParse(itemValue.Substring(itemValue.IndexOf("F", System.StringComparison.Ordinal) + 1),
                        out x))
                {
                    fl = x;
                }
                int x1;
                if (itemValue.IndexOf("S", System.StringComparison.Ordinal) >= 0 &&
                    int.TryParse(itemValue.Substring(itemValue.IndexOf("S", System.StringComparison.Ordinal) + 1),
                        out x1))
                {
                    //metric flightlevel value for standard flight level
                    fl = GetFlightlevelFromAltitudeMeter(x1);
                }

                //only use the flight level if it differs by more than 60, because some items determine nearly the same standard flight level
                if (fl != compareFlightlevel && Math.Abs(fl - compareFlightlevel) > 60)
                {
                    //mark, not to remove item, because the flightlevel differs
                    removeList.Values[i].Remove = false;
                    //switch compare flightlevel, because this flightlevel is used, now
                    compareFlightlevel = fl;
                }

                //mark, not to remove item, because some vfr or ifr position is specified explicit
                if (itemValue.IndexOf("F", System.StringComparison.Ordinal) >= 0 && ifrVfrPossition == "S")
                {
                    removeList.Values[i].Remove = false;
                    ifrVfrPossition = "F";
                }
                if (itemValue.IndexOf("S", System.StringComparison.Ordinal) >= 0 && ifrVfrPossition == "F")
                {
                    removeList.Values[i].Remove = false;
                    ifrVfrPossition = "S";
                }
            }

            //remove items
            for (int i = removeList.Count - 1; i >= 0; i--)
            {
                // Cutting from the last position backwards keeps the stored indices of earlier
                // blocks valid, since each removal shifts only the text after it.
                if (removeList.Values[i].Remove)
                {
                    retVal = retVal.Remove(removeList.Keys[i], removeList.Values[i].Length);
                }
            }

            // The cuts leave double spaces and outer spaces behind, which this collapses and
            // trims.
            retVal = RemoveCRLFFromATCString(retVal);

            return retVal;
        }
    }
}
