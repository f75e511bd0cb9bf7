/*
 * Extension methods on airway segments: one tests a flight level against the segment's text
 * minimum and maximum, and the others test whether a point or an identifier sits at either end of
 * the segment. MatchesPoint compares coordinates through the CompareTo extension on
 * ISphericalCoordinate.
 */
using System;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDataManager.ExtensionMethods
{
	public static class AWYExtensionMethods
	{
		public static bool IsUsableInFlightlevel(this EAirwaySegment segment, int flightlevel)
		{
			// To get this method to work, we do need FLs always set
			// a matching FL is only when the SRS / NAT Data is used
			if (flightlevel <= 0)
				return true;

			// The maximum is upper-cased, UNLTD becomes 999 and a leading FL is cut, so "fl245" is
			// parsed as 245.
			var MaxFlightLevel = segment.MaxFlightLevel?.ToUpperInvariant();
			if (MaxFlightLevel == "UNLTD")
				MaxFlightLevel = "999";
			if (!string.IsNullOrEmpty(MaxFlightLevel))
			{
				if (MaxFlightLevel.StartsWith("FL"))
					MaxFlightLevel = MaxFlightLevel.Substring(2);
			}

			int maxFL;
			// A missing or unparsable maximum leaves maxFL at 0, which the next check treats as no
			// limit.
			int.TryParse(MaxFlightLevel, out maxFL);
			// Values of 2000 or more are read as feet, so 24500 becomes 245.
			if (maxFL >= 2000)
				maxFL = (int)Math.Round(maxFL / 100.0, 0);
			if(maxFL == 0)
				return true;

			var MinFlightLevel = segment.MinFlightLevel?.ToUpperInvariant();
			if (!string.IsNullOrEmpty(MinFlightLevel))
			{
				if (MinFlightLevel.StartsWith("FL"))
					MinFlightLevel = MinFlightLevel.Substring(2);
			}
            int minFL;
			int.TryParse(MinFlightLevel, out minFL);
			if (minFL >= 2000)
				minFL = (int)Math.Round(minFL / 100.0, 0);

			// Both bounds are inclusive and a missing minimum counts as 0; with min 100 and max
			// 245, level 245 passes.
			if (minFL <= flightlevel && maxFL >= flightlevel)
				return true;
			return false;
		}

		public static bool MatchesPoint(this EAirwaySegment segment, IPoint point)
		{
			if (segment == null || point == null)
				return false;

			if ((segment.From == null) && (segment.To == null) || point.Position == null)
				return false;

			// assume straight line distance for IPoint, since it is not per definitionem an VOR, NDB, FIX, etc.
			if (segment.From != null && segment.From.Identifier == point.Identifier && segment.From.Position != null)
				return segment.From.Position.CompareTo(point.Position);

			// To is only reached when From's identifier differs; a From match with other
			// coordinates returns false at once.
			if (segment.To != null && segment.To.Identifier == point.Identifier && segment.To.Position != null)
				return segment.To.Position.CompareTo(point.Position);

			return false;
		}

		public static bool MatchesPointIdentifier(this EAirwaySegment segment, string pointIdentifier)
		{
			if (segment == null || string.IsNullOrEmpty(pointIdentifier))
				return false;

			if ((segment.From == null) && (segment.To == null))
				return false;

			// Identifiers are compared case-sensitively with ==.
			if ((segment.From?.Identifier == pointIdentifier) || (segment.To?.Identifier == pointIdentifier))
				return true;

			return false;
		}
	}
}
