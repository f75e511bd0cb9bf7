/*
 * Classification helpers for VHF navaids and waypoints, plus a coordinate equality test that hands
 * the decision to clsPosition.Equals.
 */
using System;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.NavigationDataManager.ExtensionMethods
{
	public static class NavExtensionMethods
	{
		public static bool IsEnrouteVHFType(this EVHFNavaid vhfNavaid)

		{
			// A plain VOR type defers to the isVOR flag, while DME, ILS, TAC and any unlisted type
			// count as not enroute.
			switch (vhfNavaid.Type)
			{
				case EVHFNavaid.VHFType.VOR:
					return vhfNavaid.isVOR;
				case EVHFNavaid.VHFType.DME:
				case EVHFNavaid.VHFType.ILS:
				case EVHFNavaid.VHFType.TAC:
					return false;
				case EVHFNavaid.VHFType.TVOR:
				case EVHFNavaid.VHFType.VORTAC:
				case EVHFNavaid.VHFType.VORDME:
					return true;
			}
			return false;
		}

		public static bool IsVFRWaypoint(this EWaypoint waypoint)
		{
			if (waypoint == null)
				return false;
			// A waypoint counts as VFR when its type string starts with an upper-case V.
			return string.IsNullOrEmpty(waypoint.WaypointType) == false && waypoint.WaypointType.StartsWith("V");
		}

		public static bool CompareTo(this ISphericalCoordinate position, ISphericalCoordinate otherPosition)
		{
			if (position == null || otherPosition == null)
				return false;

			// Both coordinates are wrapped in clsPosition so that its Equals decides; a null on
			// either side gives false.
			var obj = new clsPosition(position.Latitude, position.Longitude);
			var tmpPos = new clsPosition(otherPosition.Latitude, otherPosition.Longitude);

			return obj.Equals(tmpPos);
		}
	}
}
