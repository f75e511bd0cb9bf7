/*
 * Represents a flight level counted in hundreds of feet, on top of ASFlightLevel, whose stored
 * value is the feet count. Constructors take a level, which they multiply by 100, or an ASLength
 * in feet. TryParse turns strings such as "FL350", "GND", "M1010" or a bare number into a level,
 * using the metric table of ASMetricFlightLevel for metric prefixes. Parse wraps TryParse and
 * throws when it fails. Altitudes are returned in feet as 100 times Level.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using SelnoTix.Utility.ASUnits;

using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Utility.ASUnits.Pressure
{
    [Serializable()]
    public class ASFeetFlightLevel : ASFlightLevel
    {
        /// <summary>
        /// Bounds used by the parser: UNLTD maps to level 999, and a bare number counts as a flight
        /// level only when it is at most 999.
        /// </summary>
        public const Int32 MinValue = 0;
        public const Int32 MaxValue = 999;
        static readonly Double sc_Precision = 1;

        #region ASFlightLevel members (implemented)
        #region construction,destruction
        /// <summary>
        /// Passes MinValue straight to the base without scaling, so the stored value is 0 and Level
        /// is 0.
        /// </summary>
        public ASFeetFlightLevel()
            : base(MinValue)
        { }

        public static ASFeetFlightLevel Zero()
        {
            return new ASFeetFlightLevel();
        }

        /// <summary>
        /// The level is scaled to feet: 350 is stored as 35000 and Level reads back 350.
        /// </summary>
        public ASFeetFlightLevel(int flightLevel)
            : base(flightLevel * 100)
        { }

        /// <summary>
        /// The feet count, truncated to an integer, is stored without scaling, so 35050.9 ft gives
        /// 35050 and Level 350.
        /// </summary>
        public ASFeetFlightLevel(ASLength feet)
            : base((int)feet.InFeet())
        { }
        #endregion
        #endregion

        #region ASFlightLevel members (overriden)
        public override double Precision
        {
            get
            {
                return sc_Precision;
            }
        }
        #endregion

        #region string parser
        public static ASFeetFlightLevel Parse(String input)
        {
            ASFeetFlightLevel flightLevel;
            // Uses the default Fail behaviour for bare numbers, so an ambiguous value such as
            // "300" makes Parse throw.
            if (!TryParse(input, out flightLevel))
                throw new Exception(String.Format("Input: \"{0}\" does not match any know FlightLevel syntax", input));

            return flightLevel;
        }

        public static Boolean TryParse(String input, out ASFeetFlightLevel flightLevel, AmbiguousIntegerBehaviour behaviour = AmbiguousIntegerBehaviour.Fail)
        {
            // Null, empty or whitespace input fails at once with a null result.
            if (String.IsNullOrWhiteSpace(input)) { flightLevel = null; return false; }

            // Splits the input into a non-digit prefix and a trailing run of digits. Input that
            // fails the pattern, such as "350FL", leaves both groups empty and parsing fails.
            // Prefixes are matched case-sensitively, so "fl350" fails too.
            var match = Regex.Match(input, "^(\\D*)(\\d*)$");

            var type = match.Groups[1].Value;

            Int32 val;
            // An empty digit run, or one too large for Int32, leaves hasVal false.
            Boolean hasVal = Int32.TryParse(match.Groups[2].Value, out val);

            // Holds the level later passed to the constructor, which multiplies it by 100; it
            // stays null when no case produced a value.
            Int32? feet = null;

            switch (type)
            {
                case "GND":
                    feet = 0;
                    break;
                case "UNLTD":
                    feet = MaxValue;
                    break;
                // The digits are a metric level; "M1010" maps to FL331. A number that is not a key
                // of the standard table leaves feet unset, so parsing fails.
                case "M": // Metric Flight Level
                    if (hasVal)
                    {
                        try { feet = ASMetricFlightLevel.ConvertMetricLevelToFeetLevel(val); }
                        catch (KeyNotFoundException) { }
                    }
                    break;
                case "S": // Metric (alias)
                    if (hasVal)
                    {
                        try { feet = ASMetricFlightLevel.ConvertMetricLevelToFeetLevel(val); }
                        catch (KeyNotFoundException) { }
                    }
                    break;
                // The digits are taken as the level with no range check: "FL350" gives level 350.
                case "F": // Flight Level
                    if (hasVal)
                        feet = val;
                    break;
                case "FL": // Flight Level (alias)
                    if (hasVal)
                        feet = val;
                    break;
                case "": // unknown
                    if (hasVal)
                        switch (behaviour)
                        {
                            // Bare numbers read as feet must be whole hundreds: "35000" gives
                            // level 350, and "300" gives level 3.
                            case AmbiguousIntegerBehaviour.AsFeet:
                                if (!IsOnlyFeetNumeralValue(val))
                                    break;
                                feet = val / 100;
                                break;
                            // Bare numbers read as levels must be multiples of 10 up to 999: "350"
                            // gives level 350.
                            case AmbiguousIntegerBehaviour.AsFlightLevel:
                                if (!IsOnlyFlightLevelValue(val))
                                    break;
                                feet = val;
                                break;
                            // Without a hint only unambiguous numbers pass. 35000 is whole
                            // hundreds above 999 and gives 350. 350 is a multiple of 10 but not of
                            // 100 and gives 350. 300 and 0 fit both readings and 355 fits neither,
                            // so all three fail.
                            case AmbiguousIntegerBehaviour.Fail:
                                if (IsOnlyHundredsOfFeet(val))
                                {
                                    feet = val / 100;
                                }
                                else if (IsOnlyFlightLevel(val))
                                {
                                    feet = val;
                                }
                                break;
                        }

                    break;
            };

            if (!feet.HasValue)
            {
                flightLevel = null;
                return false;
            }

            flightLevel = new ASFeetFlightLevel((Int32)feet);
            return true;
        }

        internal static Boolean IsOnlyFeetNumeralValue(Int32 n) => (n % 100) == 0;
        internal static Boolean IsOnlyFlightLevelValue(Int32 n) => ((n % 10) == 0) && (n <= MaxValue);
        /// <summary>
        /// IsOnlyHundredsOfFeet and IsOnlyFlightLevel exclude each other, so a number passing both
        /// basic tests is treated as ambiguous.
        /// </summary>
        internal static Boolean IsOnlyHundredsOfFeet(Int32 n) => (IsOnlyFeetNumeralValue(n) && !IsOnlyFlightLevelValue(n));
        internal static Boolean IsOnlyFlightLevel(Int32 n) => (!IsOnlyFeetNumeralValue(n) && IsOnlyFlightLevelValue(n));
        #endregion

        public override ASLength CalculateStandardAltitude()
        {
            // The level is turned back into feet: Level 350 gives 35000 ft.
            return ASLength.Create<Feet>(100.0 * this.Level);
        }

        public override ASLength CalculateAltitude(double pressure, double temperature)
        {
            return ASLength.Create<Feet>(100.0 * this.Level);
        }
    }
}
