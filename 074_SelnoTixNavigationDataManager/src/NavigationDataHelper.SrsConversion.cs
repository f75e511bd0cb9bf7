/*
 * Builds clsSRSData routes from database SRS records and from NAT, PACOTS and AUSOTS track data,
 * and looks up SRS and RAD records by id. A database record has its route items loaded and is then
 * converted point by point. Track positions are snapped to nearby waypoints through
 * FindClosestWaypoint and numbered from 1. A track that yields no points gives null. Two private
 * filters check a flight level against an SRS level range and an SRS type against departure and
 * destination airports.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.NavigationDataManager.ExtensionMethods;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.NavigationDataManager
{
	public partial class NavigationDataHelper
	{
		#region Singleton Stuff

		private static readonly Dictionary<string, NavigationDataHelper> m_Instances = new Dictionary<string, NavigationDataHelper>();
		private static object NavigationDataHelperLock = new Object();

		#endregion Singleton Stuff

		#region Australian Airport Codes
		private static readonly Dictionary<string, string> s_AustralianAirportCodes = new Dictionary<string, string>()
		{
			{ "A", "YPAD" },
			{ "B", "YBBN" },
			{ "C", "NZCH" },
			{ "D", "WADD" },
			{ "M", "YMML" },
			{ "N", "NZAA" },
			{ "P", "YPPH" },
			{ "S", "YSSY" },
		};
		#endregion Australian Airport Codes

		#region Public Methods

		/// <summary>
		/// Unknown ids give null. Route items are loaded first because ConvertSRSElement returns
		/// null while SRSRouteItems is null.
		/// </summary>
		public clsSRSData GetSRSItemById(int srsId)
		{
			var logger = ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper));

			if (!NavRepo.SRSDataElements.ContainsKey(srsId))
				return null;
			var srsItem = NavRepo.SRSDataElements[srsId];

			NavRepo.LoadSRSRouteItems(new List<ESRSData>() { srsItem });

			return ConvertSRSElement(srsItem);
		}

		private clsSRSData ConvertSRSElement(ESRSData srsItem)
		{
			if (srsItem == null)
				return null;
			if (srsItem.SRSRouteItems == null)
				return null;
			if (string.IsNullOrEmpty(srsItem.FromPoint))
				return null;
			if (string.IsNullOrEmpty(srsItem.ToPoint))
				return null;

			// FromFL and ToFL hold bare numbers, so FL is prefixed before parsing; FromFL "245" is
			// passed as "FL245".
			int from = 0;
			int to = 0;
			TryGetFlightlevelAsInteger("FL" + srsItem.FromFL, out from);
			TryGetFlightlevelAsInteger("FL" + srsItem.ToFL, out to);


			// The identifier joins both endpoints with a dash, so FromPoint "A" and ToPoint "B"
			// give "A-B".
			var tmpSRSData = new clsSRSData
			{
				Identifier = srsItem.FromPoint + "-" + srsItem.ToPoint,
				SRSId = srsItem.Id,
				Source = SRSSource.DB,
				FromFl = from,
				ToFl = to,
				Type = srsItem.Type,
				SRSPoints = new List<clsSRSData.clsSRSPoint>()
			};

			var srsPoints = new List<clsSRSData.clsSRSPoint>();
			// Each route item becomes one point, kept in the stored order.
			foreach (var srsRouteItem in srsItem.SRSRouteItems)
			{
				var tmpSRSPoint = ConvertSRSPoint(srsRouteItem);
				srsPoints.Add(tmpSRSPoint);
			}

			tmpSRSData.SRSPoints = srsPoints;

			return tmpSRSData;
		}

		private clsSRSData.clsSRSPoint ConvertSRSPoint(ESRSRouteItem srsRouteItem)
		{
			return new clsSRSData.clsSRSPoint(srsRouteItem.Number, srsRouteItem.Point);
		}

        public clsSRSData GetSRSFromNAT(clsNATData natData, int flightlevel, bool useTacanRoutes)
		{
			var pointss = new List<clsSRSData.clsSRSPoint>();
			var mnpsRoute = new clsSRSData
			{
                Identifier = natData.ID,
				IsMNPSTrack = true
			};

            // An id starting with "NAT NAR " is resolved as an airway named by the rest of the id,
            // so "NAT NAR N1" looks up airway "N1" at the given level.
            if (mnpsRoute.Identifier.StartsWith("NAT NAR "))
            {
                var mapItem = FindAWYItem(mnpsRoute.Identifier.Replace("NAT NAR ", ""), flightlevel, useTacanRoutes);
                if (mapItem == null || mapItem.Item == null)
                    return null;
                var airway = (clsAirWay) mapItem.Item;
                if (airway != null)
                {
                    int i = 1;
                    // i advances for every segment even when no waypoint matches its NAVId, so
                    // point numbers can have gaps.
                    foreach (var awySegment in airway.AwySegments)
                    {
                        var point = GetAllWaypoints(true).FirstOrDefault(p => p.PointId == awySegment.NAVId);
                        if (point != null)
                        {
                            var pointId = new clsSRSData.clsSRSPoint(i, point);
                            pointss.Add(pointId);
                        }
                        i++;
                    }
                }
            }
			else
            {
                // Here i only advances for points that have a position, so numbers stay
                // contiguous.
                int i = 1;
                foreach (var natPoint in natData.NATPoints)
                {
                    if (natPoint.Position != null)
                    {
                        var pointss2 = FindClosestWaypoint(natPoint.ID, natPoint.Position, true);
                        var pointId = new clsSRSData.clsSRSPoint(i, pointss2);
                        pointss.Add(pointId);
                        i++;
                    }
                }
            }

            mnpsRoute.SRSPoints = pointss;
            // A track with no resolved points gives null instead of an empty route.
            if (mnpsRoute.SRSPoints == null || !mnpsRoute.SRSPoints.Any())
                return null;
			return mnpsRoute;
		}

		public clsSRSData GetSRSFromPACOTS(clsPACOTSData pacots)
		{
			clsSRSData.clsSRSPoint pointId = null;
			var pointss = new List<clsSRSData.clsSRSPoint>();
			try
			{
				var mnpsRoute = new clsSRSData
				{
					Identifier = pacots.ID,
					IsMNPSTrack = true
				};

				// Unlike NAT and AUSOTS, i advances for every PACOTS point, including those
				// without a position, and FindClosestWaypoint gets false as its third argument.
				int i = 1;
				foreach (var pacotsPoint in pacots.PACOTSPoints)
				{
					if (pacotsPoint.Position != null)
					{
						var point = FindClosestWaypoint(pacotsPoint.ID, pacotsPoint.Position, false);
						pointId = new clsSRSData.clsSRSPoint(i, point);
						pointss.Add(pointId);
					}

					i++;
				}

				mnpsRoute.SRSPoints = pointss;
				if (mnpsRoute.SRSPoints != null && mnpsRoute.SRSPoints.Count > 0)
					return mnpsRoute;
				return null;
			}
			catch (Exception e)
			{
				// Any failure is rethrown with the fixed message "Map - clsMap" and the original
				// exception as inner exception.
				throw new Exception("Map - clsMap", e);
			}
		}

        public clsSRSData GetSRSFromAUSOTS(clsAUSOTSData ausots)
        {
            try
            {
                var mnpsRoute = new clsSRSData
                {
                    Identifier = ausots.ID,
                    IsMNPSTrack = true
                };
                var points = new List<clsSRSData.clsSRSPoint>();
                int i = 1;
                // Numbering here advances only for points that have a position.
                foreach (var ausotsPoint in ausots.AUSOTSPoints)
                {
                    if (ausotsPoint.Position != null)
                    {
                        var point = FindClosestWaypoint(ausotsPoint.ID, ausotsPoint.Position, true);
                        var pointId = new clsSRSData.clsSRSPoint(i, point);
                        points.Add(pointId);
                        i++;
                    }
                }

                mnpsRoute.SRSPoints = points;
                if (mnpsRoute.SRSPoints != null && mnpsRoute.SRSPoints.Count > 0)
                {
                    return mnpsRoute;
                }
                return null;
            }
            catch (Exception e)
            {
                throw new Exception("Map - clsMap", e);
            }
        }

		/// <summary>
		/// Returns the stored entity as is, without loading its route items.
		/// </summary>
		public ESRSData GetSRSById(int srsId)
        {
            if (!NavRepo.SRSDataElements.ContainsKey(srsId))
                return null;
            return NavRepo.SRSDataElements[srsId];
        }
        /// <summary>
        /// Parses ids of the form RAD-annex-number. For "RAD-ABC-12", the annex is "ABC" and the
        /// number is 12, and the first RAD record with both values and at least one route item is
        /// returned. Replace removes every "RAD-" in the id, not only the prefix.
        /// </summary>
        public ERADData GetRADSRSById(string radSrsId)
        {
            if (string.IsNullOrEmpty(radSrsId))
                return null;
            // check if we try to get a RAD with this method
            if (!radSrsId.StartsWith("RAD-"))
                return null;

            // without rad prefix
            var rad = radSrsId.Replace("RAD-", "");
            if (string.IsNullOrEmpty(rad))
                return null;
            if (!rad.Contains("-"))
                return null;

            // split for annex and number
            var firstDashIndex = rad.IndexOf("-", StringComparison.Ordinal);
            var annex = rad.Substring(0, firstDashIndex).Trim();
            // Rejects an id with nothing after the dash, such as "RAD-ABC-".
            if (rad.Length <= annex.Length + 1)
                return null;
            var Nummer = rad.Substring(annex.Length+1);

            if (string.IsNullOrEmpty(Nummer))
                return null;
            
            // Get by possible RAD Annex Number
            var nummerAsInt = 0;
            // A number part that is not an integer, such as "12A", gives null.
            if (!Int32.TryParse(Nummer, out nummerAsInt))
                return null;
			return NavRepo.RADDataElements.FirstOrDefault(r => r.Annex == annex && r.Nummer == nummerAsInt && r.SRSRouteItems.Any());
		}

		public clsMapItem GetSRSMapItemFromNAT(clsNATData natData, int flightlevel, bool useTacanRoutes)
        {
            // Wraps the NAT route in a map item, or gives null when it has no points.
            var srsData = GetSRSFromNAT(natData, flightlevel, useTacanRoutes);
            if (srsData == null || srsData.SRSPoints == null || !srsData.SRSPoints.Any())
                return null;

            return new clsMapItem(srsData);
        }

        private bool IsFlightlevelWithinSRSFlightlevelRange(int flightlevel, ESRSData srsData)
        {
            if (srsData == null)
                return false;

            int MinFL;
            // Both bounds must parse as plain integers and are inclusive. A value such as "FL245"
            // fails and gives false, while "100" to "300" accepts level 300.
            if (!int.TryParse(srsData.FromFL, out MinFL))
                return false;
            int MaxFL;
            if (!int.TryParse(srsData.ToFL, out MaxFL))
                return false;
            if (MinFL > flightlevel)
                return false;
            if (flightlevel > MaxFL)
                return false;
            return true;
        }

        /// <summary>
        /// APTAPT requires the destination to match, and also the departure unless
        /// shouldLoadAllDestRoutes is set. APTNAV checks only the departure and NAVAPT only the
        /// destination, and any other type passes. The airports are dereferenced for these types.
        /// </summary>
        private bool DoesSRSTypeMatch(ESRSData srs, clsAPT departureAirport, clsAPT destinationAirport, bool shouldLoadAllDestRoutes = false)
        {
            if (srs == null)
                return false;

            if (srs.Type == "APTAPT")
            {
                if ((!shouldLoadAllDestRoutes && srs.FromPoint != departureAirport.Id) || srs.ToPoint != destinationAirport.Id)
                    return false;
            }
            if (srs.Type == "APTNAV" && srs.FromPoint != departureAirport.Id)
                return false;
            if (srs.Type == "NAVAPT" && srs.ToPoint != destinationAirport.Id)
                return false;
            return true;
        }
		#endregion Public Methods
	}
}
