/*
 * Converts level strings and speed strings, each a prefix letter followed by digits, into flight
 * levels and knots so route points can be compared. AltitudeToFL feeds SpeedToKnots, which for
 * Mach values uses GetSpeedOfSound, which in turn takes its temperature from GetIsaTemperature.
 */
using System;

namespace SelnoTix.Utility
{
    public static class ATCUtils
    {
        public static short AltitudeToFL(string altitude)
        {
            // Values shorter than four characters give 0; the digits after the prefix are parsed
            // and throw if they are not a number.
            if (string.IsNullOrEmpty(altitude) || altitude.Length < 4)
            {
                return 0;
            }

            var prefix = altitude[0];
            var fl = short.Parse(altitude.Substring(1));
            switch (prefix)
            {
                // The digits are multiplied by 10, converted from metres to feet and divided by
                // 100: M0610 gives 6100 / 0.3048 ≈ 20013 ft, so 200.
                case 'M':
                case 'S':
                    fl = (short)Math.Round((fl * 10 / 0.3048) / 100);
                    break;
                // F and A values pass through as they are, e.g. F350 gives 350; any other prefix
                // also passes through unchanged.
                case 'F':
                case 'A':
                    // no conversion needed
                    break;
            }

            return fl;
        }

        public static short SpeedToKnots(string speed, string altitude)
        {
            if (string.IsNullOrEmpty(speed) || speed.Length < 4)
            {
                return 0;
            }

            var prefix = speed[0];
            double kts = double.Parse(speed.Substring(1));
            switch (prefix)
            {
                // Kilometres per hour to knots: K0830 gives 830 / 1.852 ≈ 448.
                case 'K':
                    kts = kts / 1.852;
                    return (short)Math.Round(kts);
                // Mach in hundredths times the speed of sound at the level: M082 at F350 gives
                // 0.82 × about 576 ≈ 473 kts; a missing altitude means level 0.
                case 'M':
                    var fl = ATCUtils.AltitudeToFL(altitude);
                    kts = kts / 100 * ATCUtils.GetSpeedOfSound(fl * 100, 0);
                    return (short)Math.Round(kts);
                case 'N':
                    return (short)Math.Round(kts);

                // Unknown prefixes give 0, as do strings shorter than four characters.
                default:
                    return 0;
            }
        }

        /// <summary>
        /// calculates the speed of sound in knots at a given altitude
        /// </summary>
        /// <param name="altitudeInFeet"></param>
        /// <returns></returns>
        public static double GetSpeedOfSound(double altitudeInFeet, int isaDeviation)
        {
            double T = GetIsaTemperature(altitudeInFeet);

            // correct temperature for isa deviation
            T += isaDeviation;

            // convert to Kelvin
            T = T + 273.15;
            // The constant turns the square root of Kelvin into knots, e.g. 288.15 K at sea level
            // gives about 661.5 kts.
            double c = 38.967854 * Math.Sqrt(T);
            return c;
        }

        public static double GetIsaTemperature(double altitudeInFeet)
        {
            double T_Sea = 15;
            double Tropopause = 36089.24;

            // calculate isa temperature in C
            if (altitudeInFeet <= Tropopause)
            {
                // Temperature drops 1.9812 °C per 1000 ft, reaching -56.5 °C at the tropopause,
                // and stays constant above it.
                return T_Sea - altitudeInFeet * 1.9812 / 1000;
            }
            else
            {
                // in stratosphere 
                return -56.5;
            }
        }
    }
}
