/*
 * Converts ICAO-style level and speed strings, a unit letter followed by digits, into flight
 * levels and knots, using a standard-atmosphere temperature model to turn Mach numbers into knots.
 */
using System;

namespace SelnoTix.Utility.AtcRouteResolver
{
    /// <summary>
    /// Unit conversion helper.
    /// </summary>
    internal static class AtcUtils
    {
        /// <summary>
        /// M and S are both read as metre-based levels by AltitudeToFL; Mach shares the letter M
        /// but is only read by SpeedToKnots.
        /// </summary>
        private const char UnitMeters = 'M';
        private const char UnitTensOfMeters = 'S';
        private const char UnitAnglo = 'A';
        private const char UnitFlightLevel = 'F';
        private const double Metres = 0.3048;

        private const char Kph = 'K';
        private const char Knots = 'N';
        private const char Mach = 'M';

        private const double ABSOLUTE_ZERO = -273.15;
        private const double TROPOPAUSE_ALTITUDE = 36089.24;
        private const double GROUND_TEMPERATURE = 15.0;
        private const double ISA_TEMP_GRADIENT = 1.9812;
        private const double ISA_TEMP_TROPOPAUSE = -56.5;

        internal static short AltitudeToFL(string altitude)
        {
            // Strings under 4 characters give 0; otherwise everything after the first letter must
            // parse as a short or short.Parse throws. Unit letters without a case return the
            // digits unchanged, just like A and F.
            if (string.IsNullOrEmpty(altitude) || altitude.Length < 4)
                return 0;

            var indicator = altitude[0];
            var numerics = short.Parse(altitude.Substring(1));

            switch (indicator)
            {
                // simple conversion.
                case UnitMeters:
                case UnitTensOfMeters:
                    // Multiplies by 10, converts metres to feet and divides by 100: S1130 gives
                    // 11300 m, about 37073.5 ft, rounded to FL371.
                    numerics = (short)Math.Round(numerics * 10 / Metres / 100);
                    break;
                // leave numeric value as is
                case UnitAnglo:
                    break;
                case UnitFlightLevel:
                    break;
            }

            return numerics;
        }

        internal static short SpeedToKnots(string speed, string altitude)
        {
            // Short strings and unknown unit letters give 0.
            if (string.IsNullOrEmpty(speed) || speed.Length < 4)
                return 0;

            var indicator = speed[0];
            var numerics = double.Parse(speed.Substring(1));

            switch (indicator)
            {
                // simple conversion
                case Kph:
                    // K0830 gives 830 / 1.852 = 448.2, rounded to 448 knots.
                    numerics /= 1.852;
                    goto case Knots;

                // Digits are hundredths of Mach at the level from altitude: M082 at F350 uses
                // 35000 ft, ISA -54.3 C, a speed of sound near 576 kt, giving 473 kt. An empty
                // altitude gives FL0 and sea-level conditions.
                case Mach:
                    // aircraft pass the FL (and FL50 under it, but skip)
                    var flightLevel = AltitudeToFL(altitude);

                    // speed of sound at that height
                    numerics = (numerics / 100) * GetSpeedOfSound(flightLevel * 100, 0);
                    goto case Knots;

                case Knots:
                    return (short)Math.Round(numerics);
            }

            return 0;
        }
        /// <summary>
        /// Gets the speed of sound in knots.
        /// </summary>
        /// <param name="altitudeInFeet">The altitude in feet.</param>
        /// <param name="isaDeviation">The isa deviation.</param>
        internal static double GetSpeedOfSound(double altitudeInFeet, int isaDeviation)
        {
            // Adds the deviation in degrees to the ISA temperature, then converts to kelvin by
            // subtracting ABSOLUTE_ZERO before taking the square root.
            var temperature = GetIsaTemperature(altitudeInFeet) + isaDeviation;
            return 38.967854 * Math.Sqrt(temperature - ABSOLUTE_ZERO);
        }

        /// <summary>
        /// Get the temprature for the input altitude.
        /// </summary>
        /// <param name="altitudeInFeet">Altitude in feet.</param>
        internal static double GetIsaTemperature(double altitudeInFeet)
        {
            // Falls 1.9812 degrees per 1000 ft up to the tropopause and stays at -56.5 above it;
            // at 36089.24 ft both branches give about -56.5.
            if (altitudeInFeet <= TROPOPAUSE_ALTITUDE)
                return GROUND_TEMPERATURE - altitudeInFeet * ISA_TEMP_GRADIENT / 1000;

            return ISA_TEMP_TROPOPAUSE;
        }
    }
}
