/*
 * Resolves route and track entries into positioned points, converts navigation-database points
 * into map items, and keeps one shared helper instance per navigation-data connection string. The
 * AUSOTS and NAT routines walk their entries in order, and each lookup is anchored on the position
 * found for the entry before it. Point lookups go through NavRepo, first by numeric id or by
 * identifier, then narrowed by distance to a reference position. ConvertToMapItem turns a point
 * into a map item according to its concrete type, and the map items built from VHF and NDB navaids
 * also list the airways through that point. Per-account user waypoints and the longest SID/STAR
 * dictionaries live on the instance, so callers that get the same connection string share them.
 */
using SelnoTix.Domain.ASRoute;
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDataManager.ExtensionMethods;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.NavigationDataManager
{
    public partial class NavigationDataHelper
    {
        /// <summary>
        /// Builds a flat, positioned point list for an AUSOTS route. Airport entries only become
        /// the previous element. Airway entries are replaced by all of their segment points. Any
        /// other entry is matched to a navigation point or parsed as a position. matchPos carries
        /// the last resolved position from entry to entry, so later identifiers are matched against
        /// the closest candidate. Consecutive points with the same ID are added once, so a waypoint
        /// that ends one airway and starts the next appears once.
        /// </summary>
        private List<clsAUSOTSData.clsAUSOTSPoint> GetPointsFromAUSOTSRt(clsAPT ADEP, clsAPT DEST, clsAUSOTSData RT, int Flightlevel, bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
        {
            clsMapItem rdItem = null;
            clsAUSOTSData.clsAUSOTSPoint prevElement = null;
            List<clsAUSOTSData.clsAUSOTSPoint> retVal = new List<clsAUSOTSData.clsAUSOTSPoint>();
            clsPosition matchPos = null;

            try
            {
                for (int i1 = 0; i1 <= (RT.AUSOTSPoints.Count - 1); i1++)
                {
                    var AUSOTSPoint = RT.AUSOTSPoints[i1];
                    string id = AUSOTSPoint.ID.Trim();
                    if (IsAirport(id))
                    {
                        prevElement = AUSOTSPoint;
                    }
                    else if (IsAirway(id))
                    {
                        rdItem = null;
                        // The airway is narrowed by its neighbouring points only when there is a
                        // previous entry and a next entry and neither is an airport. An airway as
                        // the last entry, or next to an airport, falls back to the lookup by name
                        // alone.
                        if ((prevElement != null) && i1 < RT.AUSOTSPoints.Count - 1)
                        {
                            string prevId = prevElement.ID;
                            if (!IsAirport(prevId))
                            {
                                string nextId = RT.AUSOTSPoints[i1 + 1].ID;
                                if (!IsAirport(nextId))
                                {
                                    rdItem = FindAWYItem(id, prevId, nextId, Flightlevel, UseTacanRoutes);
                                }
                            }
                        }
                        if (rdItem == null)
                        {
                            rdItem = FindAWYItem(id, Flightlevel, UseTacanRoutes);
                        }
                        if (rdItem != null)
                        {
                            foreach (clsAirWaySegment AWYSeg in ((clsAirWay)rdItem.Item).AwySegments)
                            {
                                clsAUSOTSData.clsAUSOTSPoint AUSOTSRetVal = new clsAUSOTSData.clsAUSOTSPoint(AWYSeg.PtId, AWYSeg.Position)
                                {
                                    FIR = AWYSeg.FIR
                                };

                                // Compares against the last added point, so a repeat is dropped
                                // only when it is adjacent. For A B, then B C, the list becomes A
                                // B C.
                                if ((retVal.Count == 0) || (retVal[retVal.Count - 1].ID != AUSOTSRetVal.ID))
                                {
                                    retVal.Add(AUSOTSRetVal);
                                }
                            }
                        }
                    }
                    else
                    {
                        string navStr = AUSOTSPoint.ID;
                        // With no position yet there is no anchor for a distance search, so all
                        // candidates with this identifier are ordered by GetAusotsOrderedNavItems
                        // and the first is taken. Later entries take the candidate closest to the
                        // previous match.
                        if (matchPos == null)
                        {
                            var list = FindNavMapItemsFromNAV2(navStr);
                            if (list.Any())
                            {
                                rdItem = GetAusotsOrderedNavItems(list).FirstOrDefault();
                            }
                        }
                        else
                        {
                            rdItem = FindClosestNavMapItem(navStr, matchPos);
                        }

                        if (rdItem == null)
                        {
                            // An entry that is not found in the database can still be a literal
                            // position string. If it is neither, matchPos keeps the previous
                            // position, so the entry is added at the location of the point before
                            // it.
                            if (clsPosition.IsPosition(AUSOTSPoint.ID))
                            {
                                matchPos = clsPosition.GetPositionFromString(AUSOTSPoint.ID);
                            }
                        }
                        else
                        {
                            matchPos = rdItem.Position;
                        }

                        if (matchPos != null)
                        {
                            if ((retVal.Count == 0) || (retVal[retVal.Count - 1].ID != AUSOTSPoint.ID))
                            {
                                clsAUSOTSData.clsAUSOTSPoint AUSOTSRetVal = new clsAUSOTSData.clsAUSOTSPoint(AUSOTSPoint.ID, matchPos)
                                {
                                    FIR = AUSOTSPoint.FIR
                                };
                                retVal.Add(AUSOTSRetVal);
                            }
                        }
                    }
                    // Set for every kind of entry, including airways, so the airway branch always
                    // sees the entry just before it.
                    prevElement = AUSOTSPoint;
                }
                return retVal;
            }
            catch (Exception ex)
            {
                // Any failure is rethrown as a wrapper exception with the original as the inner
                // exception.
                throw new Exception("PPSData - clsSQLData", ex);
            }
        }

        /// <summary>
        /// Accepts a track when the course from its first positioned point to its last positioned
        /// point lies within the course range worked out for the departure and destination
        /// airports. A null or empty point list gives false.
        /// </summary>
        private bool IsAUSOTSTrackOk(clsAPT adep, clsAPT dest, clsAUSOTSData ausots)
        {
            double minCourse = GetMinCourse(adep, dest);
            double maxCourse = GetMaxCourse(adep, dest);

            if (ausots.AUSOTSPoints != null && ausots.AUSOTSPoints.Any())
            {
                // FirstOrDefault and LastOrDefault give null when no point has a position, so a
                // list with points but no positions returns false.
                var first = ausots.AUSOTSPoints.FirstOrDefault(p => p.Position != null);
                var last = ausots.AUSOTSPoints.LastOrDefault(p => p.Position != null);

                if (first != null && last != null && (first.Position.CourseBetweenMinMax(last.Position, minCourse, maxCourse)))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Lock object for the point and airway collection. It is not used in the code shown here.
        /// </summary>
        private readonly object pointAirwayCollection_LockObject = new object();

        /// <summary>
        /// Protected, so instances come from Instance, which caches one helper per connection
        /// string. The repository is fetched once from the accessor for the same string.
        /// </summary>
        protected NavigationDataHelper(string navigationDataConnectionString)
        {
            NavigationDataConnectionString = navigationDataConnectionString;
            NavRepo = NavigationDataManagerAccessor.Instance(NavigationDataConnectionString).Repository;
            LongestSIDCollection = new Dictionary<string, Dictionary<string, ILegacySidData>>();
            LongestSTARCollection = new Dictionary<string, Dictionary<string, ILegacyStarData>>();
            UserdefinedWaypoints = new Dictionary<string, IEnumerable<IUserWaypoint>>();
        }

        public NavigationRepository NavRepo { get; }
        public Dictionary<string, Dictionary<string, ILegacySidData>> LongestSIDCollection { get; }
        public Dictionary<string, Dictionary<string, ILegacyStarData>> LongestSTARCollection { get; }
        public Dictionary<string, IEnumerable<IUserWaypoint>> UserdefinedWaypoints { get; }
        /// <summary>
        /// Stores the waypoint list for an account. A null or empty account and a null or empty
        /// list are ignored, so this method cannot clear an account. After the call the dictionary
        /// holds the list as passed in.
        /// </summary>
        public void SetUserWaypoints(string accountIdentifier, IEnumerable<IUserWaypoint> userWaypoints)
        {
            if (string.IsNullOrEmpty(accountIdentifier) || userWaypoints == null || !userWaypoints.Any())
            {
                return;
            }

            if (!UserdefinedWaypoints.ContainsKey(accountIdentifier))
            {
                UserdefinedWaypoints.Add(accountIdentifier, userWaypoints.ToList());
            }

            if (UserdefinedWaypoints.ContainsKey(accountIdentifier))
            {
                UserdefinedWaypoints[accountIdentifier] = userWaypoints;
            }
        }

        /// <summary>
        /// Appends one waypoint to an account that already has waypoints. It copies the current
        /// list, adds the new waypoint, and stores the copy through SetUserWaypoints. An account
        /// that is not yet registered is ignored.
        /// </summary>
        public void AddUserWaypoint(string accountIdentifier, IUserWaypoint userWaypoint)
        {
            if (string.IsNullOrEmpty(accountIdentifier) || userWaypoint == null)
            {
                return;
            }

            if (!UserdefinedWaypoints.ContainsKey(accountIdentifier))
            {
                return;
            }

            var asList = new List<IUserWaypoint>(UserdefinedWaypoints[accountIdentifier]);

            asList.Add(userWaypoint);

            SetUserWaypoints(accountIdentifier, asList);
        }

        private string NavigationDataConnectionString { get; }

        /// <summary>
        /// Returns the cached helper for a connection string and creates it on first use. The check
        /// and the add are done under NavigationDataHelperLock so that two callers cannot both add
        /// the same key. A null or empty string throws before anything is cached.
        /// </summary>
        public static NavigationDataHelper Instance(string navigationDataConnectionString)
        {
            if (string.IsNullOrEmpty(navigationDataConnectionString))
            {
                throw new ApplicationException("Navigation data connectionstring is missing");
            }

            lock (NavigationDataHelperLock)
            {
                if (!m_Instances.ContainsKey(navigationDataConnectionString))
                {
                    m_Instances.Add(navigationDataConnectionString, new NavigationDataHelper(navigationDataConnectionString));
                }
            }

            return m_Instances[navigationDataConnectionString];
        }

        /// <summary>
        /// Parses a flight level in several input forms. Null or empty gives 0 and true. A plain
        /// integer is taken as feet and divided by 100 with integer division, so 35000 gives 350
        /// and 350 gives 3. UNLTD gives 999. An FL prefix is removed before parsing, so FL350 gives
        /// 350 unchanged. Any other text returns the result of int.TryParse.
        /// </summary>
        public static bool TryGetFlightlevelAsInteger(string flightlevelAsString, out int flightlevelAsInteger)
        {
            if (string.IsNullOrEmpty(flightlevelAsString))
            {
                flightlevelAsInteger = 0;
                return true;
            }

            if (int.TryParse(flightlevelAsString, out flightlevelAsInteger))
            {
                flightlevelAsInteger = Convert.ToInt32(flightlevelAsInteger / 100);
                return true;
            }

            if (flightlevelAsString == "UNLTD")
            {
                flightlevelAsInteger = 999;
                return true;
            }

            if (flightlevelAsString.StartsWith("FL"))
            {
                flightlevelAsString = flightlevelAsString.Remove(0, 2);
            }

            return int.TryParse(flightlevelAsString, out flightlevelAsInteger);
        }

        /// <summary>
        /// Delegates to the repository check. The bounds are lower latitude, right longitude, upper
        /// latitude and left longitude, in that order.
        /// </summary>
        public static bool IsWithinLimits(IPoint point, double lowerLat, double rightLon, double upperLat, double leftLon)
        {
            return NavigationRepository.IsWithinLimits(point, lowerLat, rightLon, upperLat, leftLon);
        }

        #region Utility methods

        /// <summary>
        /// Great-circle distance between two coordinates, found by converting both ends to
        /// clsPosition. A null end gives 0 rather than throwing, so a zero result does not prove
        /// the points coincide.
        /// </summary>
        private double CalculatedDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition)
        {
            if (fromPosition == null || toPosition == null)
            {
                return 0;
            }
            var startPos = new clsPosition(fromPosition.Latitude, fromPosition.Longitude);
            var endPos = new clsPosition(toPosition.Latitude, toPosition.Longitude);
            return startPos.GCDistanceTo(endPos);
        }

        private double CalculatedDistance(ISphericalCoordinate fromPosition, clsPosition toPosition)
        {
            if (fromPosition == null || toPosition == null)
            {
                return 0;
            }
            return new clsPosition(fromPosition.Latitude, fromPosition.Longitude).GCDistanceTo(toPosition);
        }

        #endregion

        /// <summary>
        /// Resolves the points of each NAT track and builds one SRS record per track. Point lookup
        /// starts from a fixed seed position at latitude 65, longitude -30. Each resolved point
        /// becomes the reference for the next, so identifiers shared by several points resolve to
        /// the one nearest the track. Null list entries are skipped. Tracks whose ID starts with
        /// "NAT NAR " get no point resolution of their own, but they still go to GetSRSFromNAT.
        /// </summary>
        public List<clsSRSData> ProcessNAT(clsAPT ADEP, clsAPT DEST, List<clsNATData> NATList, int Flightlevel, bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
        {
            List<clsSRSData> retVal = new List<clsSRSData>();

            try
            {
                clsPosition preNatPosition = new clsPosition(65, (float)-30.0);

                for (int i1 = 0; i1 <= NATList.Count - 1; i1++)
                {
                    clsNATData NATData = NATList[i1];

                    if (NATData != null)
                    {
                        if (!NATData.ID.StartsWith("NAT NAR "))
                        {
                            clsMapItem rdItem = null;

                            foreach (clsNATData.clsNATPoint NATPoint in NATData.NATPoints)
                            {
                                string navStr = NATPoint.ID;
                                string FIR = string.Empty;

                                // The seed is set before the loop, so the closest-item search is
                                // used from the first point. The first-match lookup runs only when
                                // the reference position is null.
                                rdItem = preNatPosition == null ? FindFirstNavMapItemFromNAV2(navStr) : FindClosestNavMapItem(navStr, preNatPosition);

                                if (rdItem != null)
                                {
                                    preNatPosition = rdItem.Position;
                                    var item = rdItem.Item as clsNAVItem;

                                    if (item != null)
                                    {
                                        FIR = item.FIR;
                                    }
                                }

                                // If a point is not found, preNatPosition still holds the previous
                                // position. The point then gets that position and an empty FIR.
                                if (preNatPosition != null)
                                {
                                    NATPoint.Position = preNatPosition;
                                    NATPoint.FIR = FIR;
                                }
                            }

                            var natnar = NATData.NATNAR;

                            if (natnar != null)
                            {
                                foreach (clsNATData tNat in natnar.NATList)
                                {
                                    // A NAR entry is resolved as an airway after the prefix is
                                    // removed and the name trimmed. All of its segment points are
                                    // appended to that entry's point list. Nothing is added when
                                    // the airway is not found.
                                    rdItem = FindAWYItem(tNat.ID.Replace("NAT NAR ", "").Trim(), Flightlevel, UseTacanRoutes);
                                    if (rdItem != null)
                                    {
                                        foreach (clsAirWaySegment AWYSeg in ((clsAirWay)rdItem.Item).AwySegments)
                                        {
                                            clsNATData.clsNATPoint NATPoint = new clsNATData.clsNATPoint(AWYSeg.PtId, AWYSeg.Position);
                                            tNat.NATPoints.Add(NATPoint);
                                        }
                                    }
                                }
                            }
                        }

                        // Now create and insert SRS data
                        clsSRSData tempSRsData = GetSRSFromNAT(NATData, Flightlevel, UseTacanRoutes);
                        if (tempSRsData != null)
                        {
                            retVal.Add(tempSRsData);
                        }
                    }
                }

                return retVal;
            }
            catch (Exception ex)
            {
                throw new Exception("Map - clsMap", ex);
            }
        }

        #region NAV2/Navigation methods
        /// <summary>
        /// Returns every waypoint whose CalcDistanceTo distance from the reference is at most
        /// findNavPrecision. It scans the whole collection and excludes terminal points.
        /// </summary>
        public List<IPoint> FindWaypointsFromNAV2(clsPosition referencePosition, int findNavPrecision)
        {
            var refPoint = new ASSphereCoord2D(referencePosition.Latitude, referencePosition.Longitude);

            return GetAllWaypoints().Where(n => n.Position.CalcDistanceTo(refPoint, false) <= findNavPrecision).ToList();
        }

        public IPoint GetNAVFromNAV2ByPointId(int pointId)
        {
            return LoadPointFromSQL(pointId, true);
        }

        /// <summary>
        /// Looks up a point by numeric id in a fixed order: waypoints, then VHF navaids, then NDB
        /// navaids, and terminal points only when asked. The first collection that holds the id
        /// wins. An id of 0 returns null without a lookup.
        /// </summary>
        public IPoint LoadPointFromSQL(int id, bool shouldIncludeTerminalPoints = false)
        {
            try
            {
                if (id == 0)
                {
                    return null;
                }

                if (NavRepo.Waypoints.ContainsKey(id))
                {
                    return NavRepo.Waypoints[id];
                }

                if (NavRepo.VHFNavaids.ContainsKey(id))
                {
                    return NavRepo.VHFNavaids[id];
                }

                if (NavRepo.NDBNavaids.ContainsKey(id))
                {
                    return NavRepo.NDBNavaids[id];
                }

                if (shouldIncludeTerminalPoints && NavRepo.TerminalPoints.Any(t => t.PointId == id))
                {
                    return NavRepo.TerminalPoints.First(t => t.PointId == id);
                }

                return null;
            }
            catch (Exception ex)
            {
                throw new Exception("PPSData - clsSQLData", ex);
            }
        }

        /// <summary>
        /// Finds a point by identifier. A single match is returned whatever the reference position.
        /// With several matches the one nearest the reference is returned. With no reference and
        /// zero or several matches, the result is null.
        /// </summary>
        public IPoint FindClosestWaypoint(string id, clsPosition referencePosition, bool shouldIncludeTerminalPoints = false)
        {
            var waypoints = GetAllWaypoints(shouldIncludeTerminalPoints).Where(n => n.Identifier == id).ToList();

            if (waypoints.Count == 1)
            {
                return waypoints.First();
            }

            if (referencePosition == null)
            {
                return null;
            }

            var refPoint = new ASSphereCoord2D(referencePosition.Latitude, referencePosition.Longitude);

            return waypoints.OrderBy(n => n.Position.CalcDistanceTo(refPoint, false)).FirstOrDefault();
        }

        public IEnumerable<IPoint> GetAllWaypoints(bool shouldIncludeTerminalPoints = false)
        {
            return NavRepo.GetAllWaypoints(shouldIncludeTerminalPoints);
        }

        public IEnumerable<IPoint> GetAllWaypointsByIdentifier(string waypointIdentifier, bool shouldIncludeTerminalPoints = false)
        {
            return NavRepo.GetAllWaypointsByIdentifier(waypointIdentifier, shouldIncludeTerminalPoints);
        }

        /// <summary>
        /// Passing true excludes terminal points and keeps only points that IsEnrouteNavaid
        /// accepts. Passing false includes terminal points and applies no filter.
        /// </summary>
        public IEnumerable<IPoint> LoadAllNAVFromSQL(bool onlyEnrouteNav)
        {
            return GetAllWaypoints(!onlyEnrouteNav).Where(n => !onlyEnrouteNav || IsEnrouteNavaid(n));
        }

        /// <summary>
        /// VHF navaids are judged by their VHF type, and waypoints are rejected when they are VFR
        /// waypoints. Null gives false, and any other point type counts as en route.
        /// </summary>
        public static bool IsEnrouteNavaid(IPoint point)
        {
            if (point == null)
            {
                return false;
            }

            if (point is EVHFNavaid)
            {
                return ((EVHFNavaid)point).IsEnrouteVHFType();
            }

            if (point is EWaypoint)
            {
                return !((EWaypoint)point).IsVFRWaypoint();
            }

            return true;
        }

        /// <summary>
        /// The two corners form the filter box. Bottom-left gives the lower latitude and left
        /// longitude, and top-right gives the upper latitude and right longitude, in the same order
        /// that IsWithinLimits uses.
        /// </summary>
        public IEnumerable<IPoint> GetNearbyWaypoints(clsPosition origBLPos, clsPosition origTRPos, bool shouldIncludeTerminalPoints = false)
        {
            var result = GetAllWaypoints(shouldIncludeTerminalPoints);
            return NavRepo.FilterByLatLon(result, origBLPos.Latitude, origTRPos.Longitude, origTRPos.Latitude, origBLPos.Longitude);
        }

        public clsMapItem FindFirstNavMapItemFromNAV2(string id)
        {
            clsMapItem retVal = null;
            // FirstOrDefault returns the first point when several share the identifier. It returns
            // null when none does.
            var navItem = GetAllWaypoints().FirstOrDefault(n => n.Identifier == id);

            if (navItem == null)
            {
                return retVal;
            }

            retVal = ConvertToMapItem(navItem);

            return retVal;
        }

        /// <summary>
        /// Converts every point that has this identifier, in collection order. No match gives an
        /// empty list. A point that ConvertToMapItem cannot convert is added as a null entry.
        /// </summary>
        public List<clsMapItem> FindNavMapItemsFromNAV2(string id)
        {
            var retVal = new List<clsMapItem>();

            GetAllWaypoints().Where(n => n.Identifier == id).ToList().ForEach(p => retVal.Add(ConvertToMapItem(p)));

            return retVal;
        }

        public clsMapItem FindClosestNavMapItem(string id, clsPosition referencePosition, bool shouldIncludeTerminalPoints = false)
        {
            clsMapItem retVal = null;
            var navItem = FindClosestWaypoint(id, referencePosition, shouldIncludeTerminalPoints);

            if (navItem == null)
            {
                return retVal;
            }

            retVal = ConvertToMapItem(navItem);

            return retVal;
        }

        /// <summary>
        /// Sorts all non-terminal waypoints by distance to the reference and takes the nearest. It
        /// returns null when that point is farther than maxDistance or when there are no waypoints,
        /// so nothing beyond the range is ever returned.
        /// </summary>
        public clsMapItem FindClosestNavWithinRangeFromNAV2(clsPosition referencePosition, int maxDistance)
        {
            clsMapItem retVal = null;
            var refPoint = new ASSphereCoord2D(referencePosition.Latitude, referencePosition.Longitude);
            var closestNavItem = GetAllWaypoints().OrderBy(n => n.Position.CalcDistanceTo(refPoint, false)).FirstOrDefault();

            if ((closestNavItem == null) || (closestNavItem.Position.CalcDistanceTo(refPoint, false) > maxDistance))
            {
                return retVal;
            }

            retVal = ConvertToMapItem(closestNavItem);

            return retVal;
        }

        /// <summary>
        /// Chooses the map item builder by the point's runtime type. User waypoints are tested
        /// before plain waypoints, so an object that matches both is built as a user waypoint.
        /// isTerminalPoint affects only VHF and NDB navaids, and an unrecognised type gives null.
        /// </summary>
        public clsMapItem ConvertToMapItem(IPoint navItem, bool isTerminalPoint = false)
        {
            var vhf = navItem as EVHFNavaid;

            if (vhf != null)
            {
                return isTerminalPoint ? GetTerminalVHFNavaidItem(vhf) : GetVHFNavaidItem(vhf);
            }

            var ndb = navItem as ENDBNavaid;

            if (ndb != null)
            {
                return isTerminalPoint ? GetTerminalNDBNavaidItem(ndb) : GetNDBNavaidItem(ndb);
            }

            var udwp = navItem as EUserWaypoint;

            if (udwp != null)
            {
                return GetUserDefinedWaypointItem(udwp);
            }

            var wp = navItem as EWaypoint;

            if (wp != null)
            {
                return GetWaypointItem(wp);
            }

            var tp = navItem as ETerminalPoint;

            if (tp != null)
            {
                return GetTerminalPointItem(tp);
            }

            return null;
        }

        private const clsPosition.PositionFormats UserWaypointNameFormat = (clsPosition.PositionFormats)2;

        /// <summary>
        /// Builds a user-defined waypoint at refPos, with its name formatted from the position. FIR
        /// and variation are copied from the nearest navigation point within 50 distance units when
        /// that point is a clsNAVItem. Otherwise they are left unset.
        /// </summary>
        public clsMapItem CreateUserDefinedWaypoint(string waypointIdentifier, clsPosition refPos)
        {
            var userWaypoint = new clsUDWP(refPos, waypointIdentifier)
            {
                Name = refPos.ToString(UserWaypointNameFormat)
            };

            var closestWaypoint = FindClosestNavWithinRangeFromNAV2(refPos, 50);

            if (closestWaypoint != null && closestWaypoint.Item != null)
            {
                var nav = closestWaypoint.Item as clsNAVItem;

                if (nav != null)
                {
                    userWaypoint.FIR = nav.FIR;
                    userWaypoint.Var = nav.Var;
                }
            }

            return new clsMapItem(userWaypoint);
        }

        /// <summary>
        /// Builds a VHF map item from the navaid. The magnetic variation is rounded to a whole
        /// number, so 11.6 becomes 12. A frequency that fails to parse is passed as 0. The required
        /// RNP and signal accuracy are always "0", and the item also gets the list of airways that
        /// pass through the point.
        /// </summary>
        private clsMapItem GetVHFNavaidItem(EVHFNavaid vhfNavaid)
        {
            string ReqRNP = "0";
            string SigAcc = "0";
            string airwaysFromPoint = GetAirwaysFromPointId(vhfNavaid.PointId);
            int MagnVar = (int)Math.Round(vhfNavaid.MagneticVariation);
            int pType = 1;

            double tempFreq = 0;
            double.TryParse(vhfNavaid.Frequency, out tempFreq);

            return MapItems.GetNavItem("V", vhfNavaid.Identifier, vhfNavaid.Position.Latitude, vhfNavaid.Position.Longitude, vhfNavaid.ICAO, vhfNavaid.Name, airwaysFromPoint, tempFreq, MagnVar, vhfNavaid.PointId, vhfNavaid.FIR, ReqRNP, SigAcc, pType);
        }

        /// <summary>
        /// Builds the same item as GetVHFNavaidItem and only sets the terminal flag.
        /// </summary>
        private clsMapItem GetTerminalVHFNavaidItem(EVHFNavaid vhfNavaid)
        {
            clsMapItem retVal = GetVHFNavaidItem(vhfNavaid);
            retVal.IsTerminal = true;
            return retVal;
        }

        /// <summary>
        /// Same as the VHF builder, but uses the NDB type code. Variation is rounded, and an
        /// unparsable frequency becomes 0.
        /// </summary>
        private clsMapItem GetNDBNavaidItem(ENDBNavaid ndbNavaid)
        {
            string ReqRNP = "0";
            string SigAcc = "0";
            string airwaysFromPoint = GetAirwaysFromPointId(ndbNavaid.PointId);
            int MagnVar = (int)Math.Round(ndbNavaid.MagneticVariation);
            int pType = 1;

            double tempFreq = 0;
            double.TryParse(ndbNavaid.Frequency, out tempFreq);

            return MapItems.GetNavItem("N", ndbNavaid.Identifier, ndbNavaid.Position.Latitude, ndbNavaid.Position.Longitude, ndbNavaid.ICAO, ndbNavaid.Name, airwaysFromPoint, tempFreq, MagnVar, ndbNavaid.PointId, ndbNavaid.FIR, ReqRNP, SigAcc, pType);
        }
        #endregion
    }
}
