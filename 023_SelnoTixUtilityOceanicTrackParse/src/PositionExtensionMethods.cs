/*
 * Extension methods on Position. One returns the great-circle distance to another position,
 * computed on a sphere whose radius is the constant passed in. The other writes a position as
 * degrees and minutes followed by hemisphere letters.
 */
using SelnoTix.Geography.Calculations;
using System;

namespace SelnoTix.Utility.OceanicTrackParser.ExtensionMethods
{
    public static class PositionExtensionMethods
    {
        public static double CalcDistanceTo(this Position position, Position otherPosition)
        {
            if (position == null || otherPosition == null)
            {
                // If either position is null, the result is negative infinity rather than an
                // exception, so callers must check for it.
                return double.NegativeInfinity;
            }

            return GreatCircleDistance.CalculateSpherical(position, otherPosition, 3440.0647948164146);
        }

        public static string ToIcaoString(this Position position)
        {
            int latDegrees = (int)position.Latitude;
            // The integer casts truncate toward zero and drop seconds. For example, -45.75 gives
            // -45 degrees and -45 minutes, and Math.Abs later removes both signs.
            int latMinutes = (int)(60 * ((decimal)position.Latitude - latDegrees));

            int longDegrees = (int)position.Longitude;
            int longMinutes = (int)(60 * ((decimal)position.Longitude - longDegrees));

            string longDirection;
            string latDirection;
            string icaoFormattedPosition = "";

            // Zero longitude counts as east, and zero latitude counts as north.
            if (position.Longitude >= 0)
            {
                longDirection = "E";
            }
            else
            {
                longDirection = "W";
            }

            if (position.Latitude >= 0)
            {
                latDirection = "N";
            }
            else
            {
                latDirection = "S";
            }
            
            // Minutes are omitted only when both are zero, so 52, -20 gives "52N020W" and 52.5,
            // -20 gives "5230N02000W".
            if (longMinutes == 0 && latMinutes == 0)
            {
                icaoFormattedPosition = string.Format("{0}{1}{2}{3}", Math.Abs(latDegrees).ToString().PadLeft(2, '0'), latDirection, Math.Abs(longDegrees).ToString().PadLeft(3, '0'), longDirection);
            }
            else
            {
                icaoFormattedPosition = string.Format("{0}{1}{2}{3}", Math.Abs(latDegrees).ToString().PadLeft(2, '0') + Math.Abs(latMinutes).ToString().PadLeft(2, '0'), latDirection, Math.Abs(longDegrees).ToString().PadLeft(3, '0') + Math.Abs(longMinutes).ToString().PadLeft(2, '0'), longDirection);
            }

            return icaoFormattedPosition;
        }
    }
}
