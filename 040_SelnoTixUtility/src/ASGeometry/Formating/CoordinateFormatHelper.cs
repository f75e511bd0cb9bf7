/*
 * Turns spherical coordinates into display strings: hemisphere letter with degrees, minutes and
 * seconds or decimal minutes, the ICAO position-report style, and a form with degree, minute and
 * second symbols. The public methods choose the form and the private helpers build the parts;
 * where a unit is rounded and reaches 60 it is carried into the next unit. Latitude and longitude
 * are formatted separately and joined with a space.
 */
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Utility.ASGeometry.Formating
{
    public static class CoordinateFormatHelper
    {
        #region constants
        /// <summary>
        /// Symbols used only by the private DMS helpers, after degrees, minutes and seconds.
        /// </summary>
        private const String DegreeSymbol = "°";
        private const String MinuteSymbol = "'";
        private const String SecondSymbol = "\"";
        #endregion

        #region methods

        #region public toString methods
        public static String ToFormatedString(ISphericalCoordinate coordinate, ECoordinateFormat format)
        {
            // Only the two USERNAV formats produce a coordinate; any other format, NOTSET
            // included, returns the text of NOTSET.
            switch (format)
            {
                case ECoordinateFormat.USERNAV_Degree_Minute_Second:
                case ECoordinateFormat.USERNAV_Degree_MinuteDecimal:
                    var str = LatitudeToFormatedString(coordinate, format) + " " + LongitudeToFormatedString(coordinate, format);
                    return str;
                default:
                    return ECoordinateFormat.NOTSET.ToString();
            }
        }

      /// <summary>
      /// The latitude in degrees, minutes and seconds (N51:49.23).
      /// </summary>
      public static string LatitudeToFormatedString(ISphericalCoordinate coordinate)
      {
        return LatitudeToFormatedString(coordinate, ECoordinateFormat.USERNAV_Degree_Minute_Second);
      }

      /// <summary>
      /// The longitude in degrees, minutes and seconds.
      /// </summary>
      public static string LongitudeToFormatedString(ISphericalCoordinate coordinate)
      {
        return LongitudeToFormatedString(coordinate, ECoordinateFormat.USERNAV_Degree_Minute_Second);
      }

      /// <summary>
      /// In the seconds form, seconds are rounded to whole numbers with the default to-even rule,
      /// so 58.5 gives 58 and 59.5 gives 60, which then carries: 51° 48' 59.6" prints as N51:49.0.
      /// Seconds are not padded, so 5 seconds ends in .5.
      /// </summary>
      public static string LatitudeToFormatedString(ISphericalCoordinate coordinate, ECoordinateFormat format)
      {
        switch (format)
        {
          case ECoordinateFormat.USERNAV_Degree_Minute_Second:
            // Zero latitude counts as north.
            var latLetter = coordinate.Latitude >= 0 ? "N" : "S";
            var latDegrees = Math.Abs(coordinate.LatitudeDegrees);
            var latMinutes = Math.Abs(coordinate.LatitudeMinutes);
            var latSekonds = Math.Abs(coordinate.LatitudeSeconds);
            latSekonds = Math.Round(latSekonds, 0);
            if (latSekonds >= 60)
            {
              latMinutes++;
              latSekonds -= 60;
            }
            if (latMinutes >= 60)
            {
              latDegrees++;
              latMinutes -= 60;
            }
            String latDMS = String.Format("{0}{1:00}:{2:00}.{3:0}",
                       latLetter, latDegrees, latMinutes, latSekonds);
            return latDMS;

          case ECoordinateFormat.USERNAV_Degree_MinuteDecimal:
            var llatLetter = coordinate.Latitude >= 0 ? "N" : "S";
            var llatDegrees = Math.Abs(coordinate.LatitudeDegrees);
            // Decimal minutes come from the signed latitude, made positive and rounded to one
            // decimal away from zero, e.g. 51.8166 gives 48.996 minutes, printed as N51:49.0.
            double lMinutes = Math.Round(Math.Abs(ExtractMinutesAsDouble(coordinate.Latitude)), 1, MidpointRounding.AwayFromZero);
            // The minutes are rounded to one decimal and carried, so 59.96 minutes rolls into the
            // next degree.
            if (lMinutes >= 60)
            {
              llatDegrees++;
              lMinutes -= 60;
            }
            // Invariant culture keeps a dot as the decimal separator whatever the current culture.
            String downflightlatListDM = String.Format("{0}{1:00}:{2}", llatLetter, llatDegrees, lMinutes.ToString("00.0", CultureInfo.InvariantCulture));
            return downflightlatListDM;
          default:
            return format.ToString();
        }
      }

      /// <summary>
      /// Same steps as for latitude, but degrees are padded to three digits, e.g. 8° 5' 3" prints
      /// as E008:05.3.
      /// </summary>
      public static string LongitudeToFormatedString(ISphericalCoordinate coordinate, ECoordinateFormat format)
      {
        switch (format)
        {
          case ECoordinateFormat.USERNAV_Degree_Minute_Second:
            // Unlike latitude, only a strictly positive longitude is east, so zero prints as W.
            var lonLetter = coordinate.Longitude > 0 ? "E" : "W";
            var lonDegrees = Math.Abs(coordinate.LongitudeDegrees);
            var lonMinutes = Math.Abs(coordinate.LongitudeMinutes);
            var lonSeconds = Math.Abs(coordinate.LongitudeSeconds);
            lonSeconds = Math.Round(lonSeconds, 0);
            if (lonSeconds >= 60)
            {
              lonMinutes++;
              lonSeconds -= 60;
            }

            if (lonMinutes >= 60)
            {
              lonDegrees++;
              lonMinutes -= 60;
            }

            string latDMS = String.Format("{0}{1:000}:{2:00}.{3:0}",
                       lonLetter, lonDegrees, lonMinutes,
                       lonSeconds);
            return latDMS;

          case ECoordinateFormat.USERNAV_Degree_MinuteDecimal:
            var llonLetter = coordinate.Longitude > 0 ? "E" : "W";
            var llatDegrees = Math.Abs(coordinate.LongitudeDegrees);
            double lMinutes = Math.Round(Math.Abs(ExtractMinutesAsDouble(coordinate.Longitude)), 1, MidpointRounding.AwayFromZero);
            if (lMinutes >= 60)
            {
              llatDegrees++;
              lMinutes -= 60;
            }
            String downflighlonListDM = String.Format("{0}{1:000}:{2}", llonLetter, llatDegrees,
                lMinutes.ToString("00.0", CultureInfo.InvariantCulture));
            return downflighlonListDM;
          default:
            return format.ToString();
        }
      }


        #region ICAO helper
        /// <summary>
        /// Format the given coordinate in the ICAO radar position report
        /// format. Please refer to ICAO 4444, chapter 4.15.3.2.2.2
        /// </summary>
        /// <returns>
        /// DDMMN9DDMMW/DDDMME9DDMMW or DDN9DDW/DDDE9DDW or
        /// DDMMN9DDMMW/DDDMMW9DDMMW or DDN9DDW/DDDW9DDW
        /// </returns>
        public static string GetIcaoCoordinateAsString(ISphericalCoordinate pos)
        {
            // Casting truncates toward zero, so minutes are cut, not rounded (51.9999 gives 59),
            // and for negative values both parts stay negative until Math.Abs below, e.g. -0.25
            // gives 0 degrees and -15 minutes.
            var latD = (int)pos.Latitude;
            var latM = (int)(60 * (pos.Latitude - latD));
            var lonD = (int)pos.Longitude;
            var lonM = (int)(60 * (pos.Longitude - lonD));
            string lonLetter, latLetter;
            string result = "";

            if (pos.Longitude >= 0)
                lonLetter = "E";
            else
                lonLetter = "W";

            if (pos.Latitude >= 0)
                latLetter = "N";
            else
                latLetter = "S";


            // With zero minutes in both parts only whole degrees are written, e.g. 51.0, 10.0
            // gives 51N010E; otherwise minutes follow, e.g. 51.5, -0.25 gives 5130N00015W. Here
            // zero longitude counts as east.
            if (lonM == 0 && latM == 0)
            {
                String format = "{0}" + latLetter + "{1}" + lonLetter;
                String latId = Math.Abs(latD).ToString().PadLeft(2, '0');
                String lonId = Math.Abs(lonD).ToString().PadLeft(3, '0');
                result = String.Format(format, latId, lonId);
            }
            else
            {
                String format = "{0}" + latLetter + "{1}" + lonLetter;
                String latId = Math.Abs(latD).ToString().PadLeft(2, '0') + Math.Abs(latM).ToString().PadLeft(2, '0');
                String lonId = Math.Abs(lonD).ToString().PadLeft(3, '0') + Math.Abs(lonM).ToString().PadLeft(2, '0');
                result = String.Format(format, latId, lonId);
            }

            return result;
        }

        /// <summary>
        /// GetCoordinateAsDMSString
        /// </summary>
        /// <returns>
        /// N51 49 23 E000 21 15 or N51 49 23 W000 21 15
        /// </returns>
        public static string GetCoordinateAsDMSString(ISphericalCoordinate pos, bool omitSeconds = false)
        {
            var result = LatToDMSString(pos, omitSeconds) + " " + LonToDMSString(pos, omitSeconds);
            return result;
        }
        #endregion


        #region private helpers
        /// <summary>
        /// Degrees and minutes are truncated and the rest becomes whole seconds: 51.823 gives 51
        /// degrees, 49.38 minutes and 22.8 seconds, printed after the hemisphere symbol as 51° 49'
        /// 23"; with omitSeconds the minutes are rounded instead.
        /// </summary>
        private static string LatToDMSString(ISphericalCoordinate pos, bool omitSeconds = false)
        {
            double absLat = Math.Abs(pos.Latitude);
            int d = (int)absLat;
            double minutes = (absLat - d) * 60;
            int m = (int)minutes;
            if (omitSeconds)
                m = (int)Math.Round(minutes, 0);
            minutes = (minutes - m) * 60;
            var s = Math.Round(minutes, 0);
            if (m >= 60)
            {
                d++;
                m -= 60;
            }

            // Carrying a second can bring minutes to 60, so they are checked again inside.
            if (s >= 60)
            {
                m++;
                s -= 60;
                if (m >= 60)
                {
                    d++;
                    m -= 60;
                }
            }
            String result;
            if (omitSeconds)
                result = String.Format("{0}{1}{2} {3}{4}", pos.LatitudeSymbol, d.ToString("00"), DegreeSymbol, m.ToString("00"), MinuteSymbol);
            else
                result = String.Format("{0}{1}{2} {3}{4} {5}{6}", pos.LatitudeSymbol, d.ToString("00"), DegreeSymbol, m.ToString("00"), MinuteSymbol, s.ToString("00"), SecondSymbol);
            return result;
        }

        /// <summary>
        /// Same computation as LatToDMSString on the absolute longitude with the longitude symbol;
        /// degrees are padded to two digits here as well, so 5° prints as 05 and 120° as 120.
        /// </summary>
        private static string LonToDMSString(ISphericalCoordinate pos, bool omitSeconds = false)
        {
            double absLon = Math.Abs(pos.Longitude);
            int d = (int)absLon;
            double minutes = (absLon - d) * 60;
            int m = (int)minutes;
            if (omitSeconds)
                m = (int)Math.Round(minutes, 0);
            minutes = (minutes - m) * 60;
            var s = Math.Round(minutes, 0);
            if (m >= 60)
            {
                d++;
                m -= 60;
            }

            if (s >= 60)
            {
                m++;
                s -= 60;
                if (m >= 60)
                {
                    d++;
                    m -= 60;
                }
            }
            String result;
            if (omitSeconds)
                result = String.Format("{0}{1}{2} {3}{4}", pos.LongitudeSymbol, d.ToString("00"), DegreeSymbol, m.ToString("00"), MinuteSymbol);
            else
                result = String.Format("{0}{1}{2} {3}{4} {5}{6}", pos.LongitudeSymbol, d.ToString("00"), DegreeSymbol, m.ToString("00"), MinuteSymbol, s.ToString("00"), SecondSymbol);
            return result;
        }
        #endregion

        /// <summary>
        /// Fractional degrees times 60 with the input's sign kept, since the cast truncates toward
        /// zero: -0.25 gives -15, 51.5 gives 30.
        /// </summary>
        private static Double ExtractMinutesAsDouble(Double value)
        {
            int d = (int)value;
            return ((value - d) * 60.0);
        }
        #endregion
        #endregion
    }
}
