using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.NavItems;
using SelnoTix.NavigationDataManager;
using SelnoTix.NavigationDataManager.ExtensionMethods;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDataManager { 
    /// <summary>
    /// Central class that provides navigational data in a serialized way.
    /// </summary>
    public partial class NavigationDataHelper {
        /// <summary>
        /// Checks if an airway segment is a CDR.
        /// </summary>
        /// <param name="airwaySegment">The airway to check.</param>
        /// <returns>True if the segment is closed by CDR, false if it isn't.</returns>
        public bool IsCDRAirway(EAirwaySegment airwaySegment) {
            // From and To are still dereferenced below, so only the segment and its airway are
            // guarded here.
            if (airwaySegment == null || airwaySegment.Airway == null) {
                return false;
            }

            // Only groups with at least one entry are searched; empty groups can never contribute
            // a match.
            foreach (var elementsForAirway in from tt in NavRepo.CDRAirways
                                              where tt.Value.Count > 0
                                              select tt.Value) {

                // A CDR entry matches in either direction, so a segment listed from A to B also
                // flags the segment from B to A.
                if (elementsForAirway.Any(t => t.FromPoint == airwaySegment.From.Identifier && t.Route == airwaySegment.Airway.Identifier && t.ToPoint == airwaySegment.To.Identifier)) {
                    return true;
                }

                if (elementsForAirway.Any(t => t.FromPoint == airwaySegment.To.Identifier && t.Route == airwaySegment.Airway.Identifier && t.ToPoint == airwaySegment.From.Identifier)) {
                    return true;
                }
            }

            return false;
        }
        /// <summary>
        /// Gets all CDR Items for the specified Validity Period (Start and End Date)
        /// </summary>
        /// <param name="std">Date for which the CDR entries should apply.</param>
        public List<clsCDRData> GetCDRItems(DateTime std) {
            var lstItems = new List<clsCDRData>();

            // A missing ValidFrom or ValidTo is treated as open-ended on that side, and both
            // bounds are inclusive. Example: ValidTo equal to std still counts as active.
            var activeItems = from item in NavRepo.CDRDataElements
                              where ((item.ValidTo != null && item.ValidTo.Value >= std) || item.ValidTo == null)
                              && ((item.ValidFrom != null && std >= item.ValidFrom.Value) || item.ValidFrom == null)
                              select item;

            foreach (var mItem in activeItems) {
                // The empty string fills a slot in the legacy constructor that this data has no
                // value for.
                var mclsItem = new clsCDRData(mItem.AirwayId, mItem.FromPoint, mItem.ToPoint,
                                    mItem.MinFl, mItem.MaxFl, "",
                                    mItem.CDRCategory, mItem.Monday, mItem.Tuesday, mItem.Wednesday, mItem.Thursday,
                                    mItem.Friday, mItem.Saturday, mItem.Sunday, mItem.ValidFrom ?? DateTime.MinValue, mItem.ValidTo ?? DateTime.MaxValue, mItem.Route);

                lstItems.Add(mclsItem);
            }

            return lstItems;
        }

        /// <summary>
        /// Generates the point/airway collection used to find Airways for a specific point.
        /// </summary>
        private void GeneratePointAirwayCollection() {
            // The whole dictionary is rebuilt inside the lock, so readers that take the same lock
            // never see a half-filled collection.
            lock (pointAirwayCollection_LockObject) {
                pointAirwayCollection = new Dictionary<int, string>();
                foreach (var airway in NavRepo.Airways) {
                    foreach (var airwaySegment in airway.Segments) {
                        if (pointAirwayCollection.ContainsKey(airwaySegment.From.PointId)) {
                            // Entries are slash-delimited lists such as "/A1/B2/", so searching
                            // for "/A1/" matches only the whole identifier and never a longer one
                            // like "A12".
                            if (!pointAirwayCollection[airwaySegment.From.PointId].Contains("/" + airway.Identifier + "/")) {
                                // The stored string already ends with "/", so appending the
                                // identifier plus "/" keeps the "/X/" pattern valid for every
                                // entry. Example: "/A1/" becomes "/A1/B2/".
                                pointAirwayCollection[airwaySegment.From.PointId] = pointAirwayCollection[airwaySegment.From.PointId] + airway.Identifier + "/";
                            }
                        } else {
                            // A new entry is opened with a leading and a trailing slash so that
                            // the first identifier can be matched with the same "/X/" search as
                            // the later ones.
                            pointAirwayCollection.Add(airwaySegment.From.PointId, "/" + airway.Identifier + "/");
                        }

                        // The end point is indexed as well as the start point, so the last point
                        // of an airway, which never appears as a From point, can still be found.
                        if (pointAirwayCollection.ContainsKey(airwaySegment.To.PointId)) {
                            if (!pointAirwayCollection[airwaySegment.To.PointId].Contains("/" + airway.Identifier + "/")) {
                                pointAirwayCollection[airwaySegment.To.PointId] = pointAirwayCollection[airwaySegment.To.PointId] + airway.Identifier + "/";
                            }
                        } else {
                            pointAirwayCollection.Add(airwaySegment.To.PointId, "/" + airway.Identifier + "/");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Checks if the airway is a tacan route if the airwayID starts with TA, TB, TG, TH, TL or TR.
        /// </summary>
        /// <param name="airwayId">Identifier of the airway to check.</param>
        public static bool IsTacanRoute(string airwayId) {
            if (string.IsNullOrEmpty(airwayId)) {
                return false;
            }
            // Upper-casing first makes the prefix check case-insensitive. Example: "ta12" is
            // treated like "TA12".
            var preString = airwayId.Length < 2 ? airwayId.ToUpperInvariant() : airwayId.ToUpperInvariant().Substring(0, 2);

            //Alle TACAN Routen sind mit TA, TB, TG, TH, TL oder TR benannt.
            switch (preString) {
                case "TA":
                case "TB":
                case "TG":
                case "TH":
                case "TL":
                case "TR":
                    {
                        return true;
                    }
            }

            return false;
        }

        /// <summary>
        /// Gets all Airways from the repository.
        /// </summary>
        public List<clsAirWay> GetAllAirways() {
            var airways = NavRepo.Airways
                .OrderBy(a => a.Identifier)
                .Select(a => ConvertToClsAirway(a))
                .ToList();

            airways.ForEach(a => {
                // CDR status is set after conversion, so every returned airway carries it
                // regardless of how it was converted.
                SetCDRStatus(a,true);
            });

            return airways;
        }

        /// <summary>
        /// Gets the AWY Data
        /// </summary>
        /// <param name="airway">Identifier of the AWY</param>
        /// <param name="fromPt">Identifier of the first point.</param>
        /// <param name="toPt">Identifier of the second point.</param>
        private clsAirWay GetAWY(EAirway airway, string fromPt, string toPt) {
            if (airway == null || airway.Segments == null || airway.Segments.Count == 0) {
                return null;
            }

            var segments = airway.Segments;
            var retAirway = ConvertToClsAirway(airway);

            retAirway.AwySegments = GetOrderedAirwaySegments(segments, fromPt, toPt);

            // A segment range that yields nothing between the two points is treated as no airway
            // at all.
            if (retAirway.AwySegments.Count == 0) {
                return null;
            }

            // Unlike the list methods, the CDR status here is set with false, which marks this
            // call as the single-airway lookup.
            SetCDRStatus(retAirway, false);

            return retAirway;
        }

        /// <summary>
        /// Gets all Airways from the repository.
        /// </summary>
        public List<EAirway> GetAllNAVAirways() {
            return NavRepo.Airways.ToList();
        }

        /// <summary>
        /// Gets all Airways from an airway point by its ID.
        /// </summary>
        /// <param name="pointId">ID of the airway point.</param>
        /// <returns>List of <see cref="clsAirWay"/> containing the point.</returns>
        public List<clsAirWay> GetConnectingAirways(string pointId) {
            List<clsAirWay> res = new List<clsAirWay>();
            foreach (var item in FindNavMapItemsFromNAV2(pointId)) {
                if (item != null && item.Item != null) {
                    var navItem = item.Item as clsNAVItem;
                    if (navItem != null) {
                        var airways = GetAirwaysFromPointId(navItem.Number);
                        var temp = (from a in NavRepo.Airways
                                    where airways.IndexOf("/" + a.Identifier + "/", StringComparison.Ordinal) >= 0
                                    select ConvertToClsAirway(a)).ToList();

                        temp.ForEach(a => SetCDRStatus(a, true));
                        res.AddRange(temp);
                    }
                }
            }

            // Each point found for the id contributes its own airways, so an airway through
            // several of those points appears once per point in the result; no de-duplication is
            // done here.
            return res;
        }

        /// <summary>
        /// Gets all Airways from an airway point as <see cref="clsAirWay"/>.
        /// </summary>
        /// <param name="item">The point to get airway information for.</param>
        public List<clsAirWay> GetConnectingAirways(clsNAVItem item) {
            var airways = GetAirwaysFromPointId(item.Number);

            var temp = (from a in NavRepo.Airways
                        where airways.IndexOf("/" + a.Identifier + "/", StringComparison.Ordinal) >= 0
                        select ConvertToClsAirway(a)).ToList();

            temp.ForEach(a => SetCDRStatus(a, true));
            return temp;
        }

        /// <summary>
        /// Checks if the airway is open at the given time for the given flight level..
        /// </summary>
        /// <param name="airwayId">Identifier of the airway</param>
        /// <param name="std">Date and time for which to check.</param>
        /// <param name="fromItem">Point where the airway segment starts.</param>
        /// <param name="toItem">Point where the airway segment ends.</param>
        /// <param name="flightlevel">Flight level of the aircraft.</param>
        /// <param name="useTacanRoutes">Indication if tacan routes are to be considered.</param>
        /// <param name="departureAirport">The Departure Airport of the flight data.</param>
        /// <param name="destinationAirport">The Destination Airport of the flight data.</param>
        public bool IsAirwayOpen(string airwayId, DateTime std, clsNAVItem fromItem, clsNAVItem toItem, int flightlevel, bool useTacanRoutes, clsAPT departureAirport, clsAPT destinationAirport) {
            // The legacy items are mapped to repository points by number so all overloads end in
            // the IPoint-based check.
            var fromPt = GetNAVFromNAV2ByPointId(fromItem.Number);
            var toPt = GetNAVFromNAV2ByPointId(toItem.Number);

            return IsAirwayOpen(airwayId, std, fromPt, toPt, flightlevel, useTacanRoutes, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Checks if the airway is open at the given time for the given flight level..
        /// </summary>
        /// <param name="airwayId">Identifier of the airway</param>
        /// <param name="std">Date and time for which to check.</param>
        /// <param name="fromPoint">Point where the airway segment starts.</param>
        /// <param name="toPoint">Point where the airway segment ends.</param>
        /// <param name="flightlevel">Flight level of the aircraft.</param>
        /// <param name="useTacanRoutes">Indication if tacan routes are to be considered.</param>
        /// <param name="departureAirport">The Departure Airport of the flight data.</param>
        /// <param name="destinationAirport">The Destination Airport of the flight data.</param>
        public bool IsAirwayOpen(string airwayId, DateTime std, IPoint fromPoint, IPoint toPoint, int flightlevel, bool useTacanRoutes, clsAPT departureAirport, clsAPT destinationAirport) {
            // The airway is resolved with the flight level and the TACAN setting before any
            // segment checks, so a failed lookup means closed.
            var airway = FindAWY(airwayId, fromPoint.Identifier, toPoint.Identifier, flightlevel, useTacanRoutes);
            if (airway == null) {
                return false;
            }

            return IsAirwayOpen(airway, fromPoint, toPoint, flightlevel, departureAirport, destinationAirport);
        }

        /// <summary>
        /// Checks if the airway is open at the given time for the given flight level..
        /// </summary>
        /// <param name="airway">The airway.</param>
        /// <param name="fromItem">Point where the airway segment starts.</param>
        /// <param name="toItem">Point where the airway segment ends.</param>
        /// <param name="flightlevel">Flight level of the aircraft.</param>
        /// <param name="departureAirport">The Departure Airport of the flight data.</param>
        /// <param name="destinationAirport">The Destination Airport of the flight data.</param>
        public bool IsAirwayOpen(clsAirWay airway, clsNAVItem fromItem, clsNAVItem toItem, int flightlevel, clsAPT departureAirport, clsAPT destinationAirport) {
            var fromPt = GetNAVFromNAV2ByPointId(fromItem.Number);
            var toPt = GetNAVFromNAV2ByPointId(toItem.Number);
            return IsAirwayOpen(airway, fromPt, toPt, flightlevel, departureAirport, destinationAirport);
        }
        /// <summary>
        /// Checks if the airway is open at the given time for the given flight level..
        /// </summary>
        /// <param name="airway">The airway.</param>
        /// <param name="fromPoint">Point where the airway segment starts.</param>
        /// <param name="toPoint">Point where the airway segment ends.</param>
        /// <param name="flightlevel">Flight level of the aircraft.</param>
        /// <param name="departureAirport">The Departure Airport of the flight data.</param>
        /// <param name="destinationAirport">The Destination Airport of the flight data.</param>
        public bool IsAirwayOpen(clsAirWay airway, IPoint fromPoint, IPoint toPoint, int flightlevel, clsAPT departureAirport, clsAPT destinationAirport) {
            // Callers that look up points by number may get no point back; a missing point is
            // reported as closed instead of throwing.
            if (fromPoint == null || toPoint == null) {
                return false;
            }
            var mAirway = NavRepo.Airways.FirstOrDefault(a => a.Id == airway.IntId);
            var segments = GetNewOrderedAirwaySegments(mAirway.Segments, fromPoint.Identifier, toPoint.Identifier);

            // An empty result means the two points do not lie on this airway in a usable order,
            // which is reported as closed.
            if (segments == null || !segments.Any()) {
                return false;
            }

            // The first failing segment closes the whole stretch, so every segment between the two
            // points must pass all three checks for the result to be true.
            foreach (var segment in segments) {
                // Only segments restricted to the reverse direction are rejected; bidirectional
                // and forward-only segments pass this check.
                if (segment.Direction == EAirwaySegment.DirectionType.ReverseOnly) {
                    return false;
                }

                if (!segment.IsUsableInFlightlevel(flightlevel)) {
                    return false;
                }

                if (IsAirwaySegmentClosedByRAD(segment, departureAirport, destinationAirport, flightlevel)) {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Tries to merge airways via line.
        /// </summary>
        /// <param name="airwayList">List of airways that are part of the airway.</param>
        /// <returns>Merged airway if possible, otherwise null.</returns>
        private EAirway TryMergeAirways(IEnumerable<EAirway> airwayList) {
            EAirway result = null;

            //if list is empty return null
            if (airwayList == null || !airwayList.Any()) {
                return result;
            }

            // The id list tracks which fragments have not been joined yet; a non-empty list at the
            // end means the pieces do not form one line and null is returned.
            var fragmentIdlist = airwayList.Select(a => a.Id).ToList();
            //take first airway from list
            var tempAirway = airwayList.First();
            //remove it from list of ids
            fragmentIdlist.Remove(tempAirway.Id);
            //as long as we find airways that will fit
            while (airwayList.Any(a => a.Id != tempAirway.Id && AreAirwaysConnected(a, tempAirway))) {
                //take first let's call it tempnextairway
                var tempnextAirway = airwayList.FirstOrDefault(a => a.Id != tempAirway.Id && AreAirwaysConnected(a, tempAirway));
                //is the first segment of tempnextairway starting at the last point of tempairway?
                if (tempAirway.Segments.Last().To.PointId == tempnextAirway.Segments.First().From.PointId) {
                    //add tempnextairway's segments to tempairway
                    tempAirway.Segments.AddRange(tempnextAirway.Segments);
                }
                //is the last segment of tempnextairway ending at the first point of tempairway?
                if (tempAirway.Segments.First().From.PointId == tempnextAirway.Segments.Last().To.PointId) {
                    //add tempairway's segments to the end of tempnextairway
                    tempAirway.Segments.InsertRange(0, tempnextAirway.Segments);
                }
                //remove tempnextairway from list ids
                fragmentIdlist.Remove(tempnextAirway.Id);
            }

            //if tempairway doesn't leave any fragments
            if (fragmentIdlist.Count() == 0) {
                //pass over to return value
                result = tempAirway;
            }

            return result;
        }

        /// <summary>
        /// Are airways connected via line.
        /// </summary>
        /// <param name="a1">EAirway 1.</param>
        /// <param name="a2">EAirway 2.</param>
        /// <returns>True if first or last point of airways match.</returns>
        private bool AreAirwaysConnected(EAirway a1, EAirway a2) {
            // Fragments without segments have no end points and therefore never connect.
            if (a1.Segments == null || a1.Segments.Count == 0 || a2.Segments == null || a2.Segments.Count == 0) {
                return false;
            }

            // Connection is only end-to-start in either order; two fragments sharing only a middle
            // point are not connected.
            return a1.Segments.Last().To.PointId == a2.Segments.First().From.PointId
            ||
            a1.Segments.First().From.PointId == a2.Segments.Last().To.PointId;
        }

        /// <summary>
        /// Gets the direction of a reverse segment as a short.
        /// </summary>
        /// <param name="direction">Direction of the current segment.</param>
        private static short GetReverseDirectionCode(EAirwaySegment.DirectionType direction) {
            // The cast gives the numeric value of the enum for code that stores directions as
            // short.
            return (short)GetReverseDirection(direction);
        }

        /// <summary>
        /// Gets the direction of a reverse segment.
        /// </summary>
        /// <param name="direction">Direction of the current segment.</param>
        private static EAirwaySegment.DirectionType GetReverseDirection(EAirwaySegment.DirectionType direction) {
            // Only the one-way values swap; any other direction stays as it is because it applies
            // both ways.
            if (direction == EAirwaySegment.DirectionType.ReverseOnly) {
                return EAirwaySegment.DirectionType.ForwardOnly;
            }
            if (direction == EAirwaySegment.DirectionType.ForwardOnly) {
                return EAirwaySegment.DirectionType.ReverseOnly;
            }
            return direction;
        }

        /// <summary>
        /// Converts a list of <see cref="EAirwaySegment"/>s to a list of <see cref="clsAirWaySegment"/>.
        /// </summary>
        /// <param name="segments">Enumerable of <see cref="EAirwaySegment"/>s to convert.</param>
        private static IEnumerable<clsAirWaySegment> GetAirwaySegments(List<EAirwaySegment> segments) {
            var retList = new List<clsAirWaySegment>();

            EAirwaySegment previousSegment = null;
            foreach (var s in segments) {
                var airwaySegment = ConvertToAirwaySegment(s);
                // A gap between the end of one segment and the start of the next marks a break in
                // the airway, so an end record for the previous segment closes that piece before
                // the next begins.
                if (previousSegment != null && previousSegment.To.Id != s.From.Id) {
                    var airwayEndSegment = ConvertToAirwayEndSegment(previousSegment);
                    // "E" marks an end record in the legacy model, in place of a one-way code.
                    airwayEndSegment.OneWay = "E";

                    retList.Add(airwayEndSegment);
                }
                retList.Add(airwaySegment);
                previousSegment = s;
            }

            // Every list ends with an end record for the final segment, because normal records
            // only carry the From point and the last To point would otherwise be lost.
            var lastAirwayEndSegment = ConvertToAirwayEndSegment(segments.Last());
            lastAirwayEndSegment.OneWay = "E";
            retList.Add(lastAirwayEndSegment);

            return retList;
        }

        /// <summary>
        /// Converts a list of <see cref="EAirwaySegment"/>s to a list of <see cref="clsAirWaySegment"/> segments reversed.
        /// </summary>
        /// <param name="segments">Enumerable of <see cref="EAirwaySegment"/>s to convert.</param>
        private IEnumerable<clsAirWaySegment> GetReverseClsAirwaySegments(List<EAirwaySegment> segments) {
            var retList = new List<clsAirWaySegment>();

            EAirwaySegment previousSegment = null;
            // The input is copied before reversing so the caller's segment order is left
            // unchanged.
            var reverseSegments = new List<EAirwaySegment>(segments);
            reverseSegments.Reverse();
            foreach (var s in reverseSegments) {
                var airwaySegment = ConvertToReverseClsAirwaySegment(s);
                // In reverse order each segment runs from To to From, so continuity is checked
                // between the previous From and the current To.
                if (previousSegment != null && previousSegment.From.Id != s.To.Id) {
                    var airwayEndSegment = ConvertToReverseAirwayEndSegment(previousSegment);
                    airwayEndSegment.OneWay = "E";
                    retList.Add(airwayEndSegment);
                }
                retList.Add(airwaySegment);
                previousSegment = s;
            }

            // The last reversed segment is the first original one; its reverse end record closes
            // the list.
            var lastAirwayEndSegment = ConvertToReverseAirwayEndSegment(reverseSegments.Last());
            lastAirwayEndSegment.OneWay = "E";
            retList.Add(lastAirwayEndSegment);

            return retList;
        }

        /// <summary>
        /// Convert an <see cref="EAirwaySegment"/> to the legacy <see cref="clsAirWaySegment"/>.
        /// </summary>
        /// <param name="segment"><see cref="EAirwaySegment"/> to convert.</param>
        private static clsAirWaySegment ConvertToAirwaySegment(EAirwaySegment segment) {
            clsAirWaySegment result = null;
            if (segment == null) {
                return result;
            }

            // Distances are not computed in this conversion; the legacy fields receive "0".
            var distFromRecArp = "0";
            const string distFromPrevAwsSeg = "0";
            // A level that cannot be parsed leaves the out value at its default, and that value is
            // passed on as the limit.
            TryGetFlightlevelAsInteger(segment.MinFlightLevel, out var minFl);
            TryGetFlightlevelAsInteger(segment.MaxFlightLevel, out var maxFl);


            result = new clsAirWaySegment(
                    segment.Airway.Identifier,
                    segment.FromIdentifier,
                    distFromRecArp,
                    minFl,
                    maxFl,
                    distFromPrevAwsSeg,
                    segment.From.Position.CalcAngleTo(segment.To.Position).Degree, // Direction
                    GetAirwaySegmentOneway(segment), // Oneway
                    segment.From.ICAO, // ICAO
                    segment.From.Position.Latitude,
                    segment.From.Position.Longitude,
                    GetAirwaySegmentDirection(segment), // Direction
                    segment.From.FIR // Fir
                );

            // RecordId and NAVId keep the link back to the repository segment and point for later
            // lookups.
            result.RecordId = segment.Id;
            result.NAVId = segment.From.PointId;
            result.CruiseTable = segment.CruiseTable;
            return result;
        }

        /// <summary>
        /// Convert an <see cref="EAirwaySegment"/> to the legacy <see cref="clsAirWaySegment"/> for the end point.
        /// </summary>
        /// <param name="segment"><see cref="EAirwaySegment"/> to convert.</param>
        private static clsAirWaySegment ConvertToAirwayEndSegment(EAirwaySegment segment) {
            clsAirWaySegment result = null;
            if (segment == null) {
                return result;
            }

            var distFromRecArp = "0";
            const string distFromPrevAwsSeg = "0";
            TryGetFlightlevelAsInteger(segment.MinFlightLevel, out var minFl);
            TryGetFlightlevelAsInteger(segment.MaxFlightLevel, out var maxFl);

            result = new clsAirWaySegment(
                    segment.Airway.Identifier,
                    segment.ToIdentifier,
                    distFromRecArp,
                    minFl,
                    maxFl,
                    distFromPrevAwsSeg,
                    segment.To.Position.CalcAngleTo(segment.To.Position).Degree, // Direction
                    GetAirwaySegmentOneway(segment), // Oneway
                    segment.To.ICAO, // ICAO
                    segment.To.Position.Latitude,
                    segment.To.Position.Longitude,
                    GetAirwaySegmentDirection(segment), // Direction
                    segment.To.FIR // Fir
                );
            result.RecordId = segment.Id;
            // The end record uses the To point, so NAVId here identifies the point where the
            // segment ends.
            result.NAVId = segment.To.PointId;
            result.CruiseTable = segment.CruiseTable;
            return result;
        }

        /// <summary>
        /// Gets the direction of the airway for the segment as string ("N", "E", "S" or "W").
        /// </summary>
        /// <param name="segment">Segment to get information for.</param>
        /// <param name="isReverse">Indicates if the direction is to be reversed.</param>
        private static string GetAirwaySegmentDirection(EAirwaySegment segment, bool isReverse = false) {
            if (string.IsNullOrEmpty(segment.CruiseTable)) {
                return "";
            }

            // Only a two-character cruise table yields a direction, taken from its first
            // character; any other length gives an empty string.
            if (segment.CruiseTable.Length == 2) {
                return segment.CruiseTable.Substring(0, 1);
            }

            return "";
        }

        /// <summary>
        /// Gets the list of all FIRs in AWY.
        /// </summary>
        /// <param name="awy">Airway.</param>
        private static string GetAirwayFirList(clsAirWay awy) {
            // The list starts and each FIR ends with "/", so a FIR can be searched as "/X/".
            // Example: FIRs A and B give "/A/B/"; no segments give "/".
            var firList = "/";
            if (awy.AwySegments == null || !awy.AwySegments.Any()) {
                return firList;
            }

            foreach (var segm in awy.AwySegments) {
                firList = firList + segm.FIR + "/";
            }

            return firList;
        }

        /// <summary>
        /// Gets the oneway of the airway segment as string ("B", "F" or "").
        /// </summary>
        /// <param name="segment">Segment to get information for.</param>
        /// <param name="isReverse">Indicates if the direction is to be reversed.</param>
        private static string GetAirwaySegmentOneway(EAirwaySegment segment, bool isReverse = false) {
            // With isReverse the one-way code flips, so a reverse-only segment reads as forward
            // once the airway is walked backwards.
            if (segment.Direction == EAirwaySegment.DirectionType.ReverseOnly) {
                if (isReverse) {
                    return "F";
                }

                return "B";
            }

            if (segment.Direction == EAirwaySegment.DirectionType.ForwardOnly) {
                if (isReverse) {
                    return "B";
                }

                return "F";
            }

            // An empty code means the segment is not restricted to one direction.
            return "";
        }
    }
}
