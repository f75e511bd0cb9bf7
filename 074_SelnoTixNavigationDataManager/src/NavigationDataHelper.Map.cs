using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDataManager
{
    /// <summary>
    /// The look-ups the legacy map makes in a NAV2 data set, under the names it calls them
    /// (it knew this class as NAVDataHelper).
    /// </summary>
    public partial class NavigationDataHelper
    {
        /// <summary>The helper of the data set's connection string.</summary>
        public static NavigationDataHelper Instance(INAVDataSet navDataSet)
        {
            return Instance(navDataSet.ConnectionString);
        }

        /// <summary>The waypoints and navaids, with the user's own waypoints when asked.</summary>
        public IEnumerable<IPoint> GetAllWaypoints(bool shouldIncludeTerminalPoints, bool shouldIncludeUserDefinedWaypoints, IUser user)
        {
            var points = GetAllWaypoints(shouldIncludeTerminalPoints);
            if (!shouldIncludeUserDefinedWaypoints || user?.CurrentAccount == null
                || !UserdefinedWaypoints.ContainsKey(user.CurrentAccount.ICAO_ID))
            {
                return points;
            }
            return points.Concat(UserdefinedWaypoints[user.CurrentAccount.ICAO_ID]);
        }

        /// <summary>The navaid or waypoint with this point id as a map item, null when there is none.</summary>
        public clsMapItem LoadNAVMapItemsFromSQL(int pointId, bool shouldIncludeTerminalPoints)
        {
            var point = LoadPointFromSQL(pointId, shouldIncludeTerminalPoints);
            return point == null ? null : ConvertToMapItem(point, shouldIncludeTerminalPoints);
        }

        /// <summary>The airports of a list written "/EGLL/EDDF/".</summary>
        public List<clsAPT> LoadAPTFromNAV2(string idList)
        {
            return idList.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(FindApt).Where(a => a != null).ToList();
        }

        public List<clsPaxInfo> GetPaxInfoData()
        {
            return (NavRepo.PaxInfoElements ?? new List<EPaxInfoData>())
                .Select(p => new clsPaxInfo(p.Id, p.Type, p.Text1, p.Text2, p.Lat, p.Lon)).ToList();
        }

        public List<ERestrictedAirspace> GetRestrictedAirspaces()
        {
            return NavRepo.RestrictedAirspaces;
        }

        /// <summary>
        /// The grid MORA heights, keyed as the map reads them: one row of 360 longitudes per whole
        /// latitude, from -90 and -180.
        /// </summary>
        public Dictionary<int, int> LoadGridMoraFromSQL()
        {
            var list = new Dictionary<int, int>();
            foreach (var mora in NavRepo.GridMoraElements ?? new List<EGridMora>())
            {
                int height;
                int.TryParse(mora.Height, NumberStyles.Integer, CultureInfo.InvariantCulture, out height);
                list[(90 + mora.Latitude) * 360 + 180 + mora.Longitude] = height;
            }
            return list;
        }

        /// <summary>The outlines of the FIRs and UIRs.</summary>
        public List<clsFIRShape> GetFIRUIRList()
        {
            var list = new List<clsFIRShape>();
            foreach (var airspace in NavRepo.Airspaces ?? new List<EAirspace>())
            {
                if (airspace.Shape == null || airspace.Shape.IsNull)
                {
                    continue;
                }
                var shape = new clsFIRShape { ID = airspace.AirspaceIdentifier, FIRIcao = airspace.AirspaceIdentifier };
                int count = airspace.Shape.STNumPoints().Value;
                for (int i = 1; i <= count; i++)
                {
                    var point = airspace.Shape.STPointN(i);
                    shape.Positions.Add(new clsPosition(point.Lat.Value, point.Long.Value));
                }
                list.Add(shape);
            }
            return list;
        }

        /// <summary>The airway with its segments in the other direction.</summary>
        public EAirway GetReverseAirway(EAirway airway)
        {
            if (airway == null)
            {
                return null;
            }
            var reversed = new EAirway(airway.Id, airway.Identifier, airway.AreaCode) { MainId = airway.MainId };
            for (int i = airway.Segments.Count - 1; i >= 0; i--)
            {
                var segment = ConvertToReverseAirwaySegment(airway.Segments[i]);
                segment.Airway = reversed;
                reversed.Segments.Add(segment);
            }
            return reversed;
        }

        /// <summary>The CDR entries of the airway that this CDR entry belongs to.</summary>
        public IEnumerable<clsCDRData> GetCDRSegments(clsAPT departureAirport, clsAPT destinationAirport, clsCDRData cdr, int flightlevel, bool useTacanRoutes)
        {
            return GetCDRItems(cdr.WEF).Where(c => c.Air_Route_Id == cdr.Air_Route_Id
                && c.Min <= flightlevel && c.Max >= flightlevel).ToList();
        }

        #region SIDs and STARs

        public IEnumerable<ESIDSTAR> GetSIDsForAirport(string airportICAO)
        {
            return NavRepo.GetSIDListForAirport(airportICAO);
        }

        public bool IsSIDByATCOnly(clsAPT departureAirport, string sidIdentifier)
        {
            return GetSIDsForAirport(departureAirport.Id).Where(s => s.Identifier == sidIdentifier).Any(s => s.IsByATCOnly);
        }

        public bool IsSTARByATCOnly(clsAPT destinationAirport, string starIdentifier, string pointIdentifier)
        {
            return GetSTARsForAirport(destinationAirport.Id).Where(s => s.Identifier == starIdentifier
                && s.EnroutePoints.Any(p => p.Point != null && p.Point.Identifier == pointIdentifier)).Any(s => s.IsByATCOnly);
        }

        public List<clsMapItem> GetSIDMapItemsForAirport(clsAPT airport)
        {
            return GetSIDDataForAirport(airport, NavRepo.GetSIDListForAirport(airport.Id)).Select(s => new clsMapItem(s)).ToList();
        }

        public List<clsMapItem> GetDepPointsMapItemsForAirport(clsAPT airport)
        {
            return GetSIDDataForAirport(airport, NavRepo.GetDepPointsForAirport(airport.Id)).Select(s => new clsMapItem(s)).ToList();
        }

        public List<clsMapItem> GetSTARMapItemsForAirport(clsAPT airport)
        {
            return GetSTARDataForAirport(airport, GetSTARsForAirport(airport.Id)).Select(s => new clsMapItem(s)).ToList();
        }

        public List<clsMapItem> GetArrPointsMapItemsForAirport(clsAPT airport)
        {
            return GetSTARDataForAirport(airport, GetArrPointsForAirport(airport.Id)).Select(s => new clsMapItem(s)).ToList();
        }

        /// <summary>The SID by its NAV2 identifier or its legacy name (which spells the last point in full).</summary>
        public clsSidData GetSIDDataFromId(string sidId, string airportId)
        {
            var airport = FindApt(airportId);
            if (airport == null)
            {
                return null;
            }
            var sids = GetSIDsForAirport(airportId).ToList();
            return GetSIDDataForAirport(airport, sids.Where(s => s.Identifier == sidId)).FirstOrDefault()
                ?? GetSIDDataForAirport(airport, sids).FirstOrDefault(s => s.ID == sidId);
        }

        /// <summary>The STAR by its NAV2 identifier or its legacy name.</summary>
        public clsStarData GetSTARDataFromId(string starId, string airportId)
        {
            var airport = FindApt(airportId);
            if (airport == null)
            {
                return null;
            }
            var stars = GetSTARsForAirport(airportId).ToList();
            return GetSTARDataForAirport(airport, stars.Where(s => s.Identifier == starId)).FirstOrDefault()
                ?? GetSTARDataForAirport(airport, stars).FirstOrDefault(s => s.ID == starId);
        }

        /// <summary>The longest SID of the airport that ends at the point, null when none does.</summary>
        public clsSidData GetLongestSID(string pointId, string airportId, IUser user)
        {
            var airport = FindApt(airportId);
            return airport == null ? null : GetSIDDataForAirport(airport, GetSIDsForAirport(airportId))
                .Where(s => s.LastPoint() != null && s.LastPoint().ID == pointId).OrderByDescending(s => s.Dist).FirstOrDefault();
        }

        /// <summary>The longest STAR of the airport that starts at the point (approaches too when asked).</summary>
        public clsStarData GetLongestSTAR(string pointId, string airportId, bool includeApproaches, IUser user)
        {
            var airport = FindApt(airportId);
            if (airport == null)
            {
                return null;
            }
            var stars = GetSTARsForAirport(airportId);
            if (includeApproaches)
            {
                stars = stars.Concat(NavRepo.GetApproachListForAirport(airportId));
            }
            return GetSTARDataForAirport(airport, stars)
                .Where(s => s.FirstPoint() != null && s.FirstPoint().ID == pointId).OrderByDescending(s => s.Dist).FirstOrDefault();
        }

        /// <summary>
        /// One legacy SID per procedure and exit point: from the airport to the point where it
        /// joins the enroute structure; its distance is the great circle between the two.
        /// </summary>
        private static List<clsSidData> GetSIDDataForAirport(clsAPT airport, IEnumerable<ESIDSTAR> sids)
        {
            var list = new List<clsSidData>();
            foreach (var sid in sids.Where(s => s != null))
            {
                foreach (var point in sid.EnroutePoints.Where(p => p.Point != null))
                {
                    var sidPoint = NewSIDSTARPoint(point.Point);
                    var data = new clsSidData(sid.Id, airport.Id, sid.Identifier, RunwayOf(sid), Math.Round(airport.Position.GCDistanceTo(sidPoint.Position), 0))
                    {
                        DepPoints = new List<clsSidPoint> { new clsSidPoint(sidPoint.ID, sidPoint.Position, sidPoint.FIR) { NAVNumber = sidPoint.NAVNumber } }
                    };
                    list.Add(data);
                }
            }
            return list;
        }

        /// <summary>One legacy STAR per procedure and entry point, as for the SIDs.</summary>
        private static List<clsStarData> GetSTARDataForAirport(clsAPT airport, IEnumerable<ESIDSTAR> stars)
        {
            var list = new List<clsStarData>();
            foreach (var star in stars.Where(s => s != null))
            {
                foreach (var point in star.EnroutePoints.Where(p => p.Point != null))
                {
                    var starPoint = NewSIDSTARPoint(point.Point);
                    var data = new clsStarData(airport.Id, star.Identifier, RunwayOf(star), Math.Round(airport.Position.GCDistanceTo(starPoint.Position), 0))
                    {
                        STARId = star.Id,
                        IsApproach = star.Type == ESIDSTAR.SIDSTARType.Approach,
                        ArrPoints = new List<clsStarPoint> { new clsStarPoint(starPoint.ID, starPoint.Position, starPoint.FIR) { NAVNumber = starPoint.NAVNumber } }
                    };
                    list.Add(data);
                }
            }
            return list;
        }

        private static clsSidPoint NewSIDSTARPoint(IPoint point)
        {
            return new clsSidPoint(point.Identifier, new clsPosition(point.Position.Latitude, point.Position.Longitude), point.FIR) { NAVNumber = point.PointId };
        }

        private static string RunwayOf(ESIDSTAR procedure)
        {
            var runway = procedure.RunwayConnections.FirstOrDefault();
            return runway == null ? "" : runway.Identifier;
        }

        /// <summary>
        /// Whether the SID may be flown: the first closure entry of the availability list that
        /// names the departure, the SID (or ALL), the point (or ALL) and, when given, the
        /// destination, and that applies on the day of departure, decides; with none it is open.
        /// </summary>
        public static bool IsSIDAvailable(List<clsSIDSTARClosure> sidStarClosureList, DateTime stdDateTime, clsAPT adep, clsAPT dest, string sidId, string pointId, string acftType)
        {
            return IsAvailable(sidStarClosureList, stdDateTime, adep, dest, sidId, pointId);
        }

        /// <summary>As IsSIDAvailable, for a STAR of the destination.</summary>
        public static bool IsSTARAvailable(List<clsSIDSTARClosure> sidStarClosureList, DateTime stdDateTime, clsAPT adep, clsAPT dest, string starId, string pointId, string acftType)
        {
            return IsAvailable(sidStarClosureList, stdDateTime, dest, adep, starId, pointId);
        }

        private static bool IsAvailable(List<clsSIDSTARClosure> closures, DateTime date, clsAPT airport, clsAPT otherAirport, string procedureId, string pointId)
        {
            var closure = (closures ?? new List<clsSIDSTARClosure>()).FirstOrDefault(c =>
                string.Equals(c.AptId, airport?.Id, StringComparison.OrdinalIgnoreCase)
                && Names(c.SIDSTARId, procedureId) && Names(c.PtId, pointId)
                && (string.IsNullOrEmpty(c.FromToAPT) || Names(c.FromToAPT, otherAirport?.Id) || c.FromToAPT == c.AptId)
                && AppliesOn(c, date));
            return closure == null || closure.Open;
        }

        private static bool Names(string entry, string value)
        {
            return string.IsNullOrEmpty(entry) || entry.Equals(AllString, StringComparison.OrdinalIgnoreCase)
                || string.Equals(entry, value, StringComparison.OrdinalIgnoreCase);
        }

        private static bool AppliesOn(clsSIDSTARClosure closure, DateTime date)
        {
            DateTime from, to;
            if (DateTime.TryParse(closure.ValidFrom, CultureInfo.InvariantCulture, DateTimeStyles.None, out from) && date < from)
            {
                return false;
            }
            if (DateTime.TryParse(closure.ValidTo, CultureInfo.InvariantCulture, DateTimeStyles.None, out to) && date > to.Date.AddDays(1).AddTicks(-1))
            {
                return false;
            }
            // Days of week as digits, 1 for Monday to 7 for Sunday.
            var day = date.DayOfWeek == DayOfWeek.Sunday ? 7 : (int)date.DayOfWeek;
            return string.IsNullOrWhiteSpace(closure.DOW) || closure.DOW.Contains(day.ToString(CultureInfo.InvariantCulture));
        }

        #endregion
    }
}
