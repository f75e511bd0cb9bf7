using System;
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.UserInterfaces;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDataManager;

namespace SelnoTix.Domain.ASNAV
{
    /// <summary>
    /// The look-ups of the legacy FastRouting forms in the data set, as map items and airways;
    /// answered by the data set's NavigationDataHelper.
    /// </summary>
    public partial class NAVDataHelper
    {
        private NavigationDataHelper Legacy
        {
            get { return NavigationDataHelper.Instance(ConnectionString); }
        }

        public static clsAirWay ConvertToClsAirway(EAirway airway)
        {
            return NavigationDataHelper.ConvertToClsAirway(airway);
        }

        public List<EAirway> GetAllNAVAirways()
        {
            return Legacy.GetAllNAVAirways();
        }

        /// <summary>The airways through the point, as the repository lists them.</summary>
        public string GetAirwaysFromPointId(int pointId)
        {
            return Legacy.GetAirwaysFromPointId(pointId);
        }

        /// <summary>How many points of the data set carry this identifier.</summary>
        public int GetNAVCountFromNavId(string navId)
        {
            return GetAllWaypointsByIdentifier(navId).Count();
        }

        /// <summary>The point id of the first point with this identifier; 0 when there is none.</summary>
        public int GetNAVNumberFromNavId(string navId)
        {
            var point = GetAllWaypointsByIdentifier(navId).FirstOrDefault();
            return point == null ? 0 : point.PointId;
        }

        /// <summary>Of the points with this identifier, the one nearest to the position (FlightPlanning's PDP points).</summary>
        public IPoint FindClosestWaypoint(string id, clsPosition referencePosition, bool shouldIncludeTerminalPoints)
        {
            return Legacy.FindClosestWaypoint(id, referencePosition, shouldIncludeTerminalPoints);
        }

        public IEnumerable<IPoint> LoadAllNavaidsByIdentifier(string identifier, bool shouldIncludeTerminalPoints)
        {
            return GetAllWaypointsByIdentifier(identifier, shouldIncludeTerminalPoints).ToList();
        }

        /// <summary>One line for a point in a choice list: identifier, name, ICAO region, FIR, position and frequency.</summary>
        public static string GetNavaidString(IPoint navaid)
        {
            var position = new clsPosition(navaid.Position.Latitude, navaid.Position.Longitude);
            return string.Join(" ", new[] { navaid.Identifier, navaid.Name, navaid.ICAO, navaid.FIR, position.ToString(), navaid.Frequency }
                .Where(s => !string.IsNullOrWhiteSpace(s)).Select(s => s.Trim()));
        }

        /// <summary>The RAD restrictions of the segment's airway that start or end at its points, one a line.</summary>
        public string GetAirwayRADInfoString(EAirwaySegment airwaySegment)
        {
            var rads = (Legacy.NavRepo.RADDataElements ?? new List<ERADData>())
                .Where(r => r.Airway == airwaySegment.Airway?.Identifier
                            && (r.FromPoint == airwaySegment.FromIdentifier || r.ToPoint == airwaySegment.ToIdentifier));
            return string.Join(Environment.NewLine, rads.Select(r =>
                string.Format("{0} {1}: {2}-{3} FL{4}-{5}{6}", r.Annex, r.Nummer, r.FromPoint, r.ToPoint, r.FromFL, r.ToFL, r.Closed ? " closed" : "")));
        }

        /// <summary>
        /// The points with this identifier inside the map area (lower left, upper right) as map items.
        /// </summary>
        public List<clsMapItem> LoadNAVMapItemsFromSQL(clsPosition bottomLeft, clsPosition topRight, string identifier, bool shouldIncludeTerminalPoints, bool shouldIncludeUserDefinedWaypoints, IUser user)
        {
            return GetAllWaypointsByIdentifier(identifier, shouldIncludeTerminalPoints, shouldIncludeUserDefinedWaypoints, user)
                .Where(p => NavigationDataHelper.IsWithinLimits(p, bottomLeft.Latitude, topRight.Longitude, topRight.Latitude, bottomLeft.Longitude))
                .Select(p => Legacy.ConvertToMapItem(p)).Where(m => m != null).ToList();
        }

        /// <summary>The point with this identifier on the airway, as a map item; null when the airway does not pass it.</summary>
        public clsMapItem FindNavMapItemOnAirwayFromNAV2(string pointIdentifier, string airwayIdentifier)
        {
            var point = GetAllNAVAirways().Where(a => a.Identifier == airwayIdentifier).SelectMany(a => a.Segments)
                .SelectMany(s => new[] { s.From, s.To }).FirstOrDefault(p => p != null && p.Identifier == pointIdentifier);
            return point == null ? null : Legacy.ConvertToMapItem(point);
        }
    }
}
