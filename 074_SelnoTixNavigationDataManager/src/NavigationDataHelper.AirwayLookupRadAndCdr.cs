using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.MapItems;
using SelnoTix.NavigationDataManager.ExtensionMethods;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.NavigationDataManager
{
    public partial class NavigationDataHelper
    {
        #region Airway Methods

        /// <summary>
        /// Find an airway from the database.
        /// </summary>
        /// <param name="airwayIdentifier">The airway identifier.</param>
        /// <param name="fromPoint">The from point.</param>
        /// <param name="toPoint">The to point.</param>
        /// <param name="flightlevel">The flightlevel.</param>
        /// <param name="useTacanRoutes">if set to <c>true</c> [use tacan routes].</param>
        /// <returns></returns>
        public clsAirWay FindAirway(string airwayIdentifier, IPoint fromPoint, IPoint toPoint, int flightlevel, bool useTacanRoutes)
        {
            if (string.IsNullOrEmpty(airwayIdentifier) || fromPoint == null || toPoint == null)
            {
                return null;
            }

            // Candidates need the name and at least one of the two points; an airway holding both
            // points is preferred below.
            var airways = NavRepo.Airways.Where(a => a.Identifier == airwayIdentifier && (a.Segments.Any(s => s.MatchesPoint(fromPoint)) || a.Segments.Any(s => s.MatchesPoint(toPoint)))).ToList();
            if (!airways.Any())
            {
                return null;
            }

            // look for an airway that contains both the from and the to point.
            EAirway foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => s.MatchesPoint(fromPoint)) && a.Segments.Any(s => s.MatchesPoint(toPoint)));

            // A retry with null-safe segment checks, used only when the first search found none
            // among several candidates. Errors are logged and rethrown, so the caller still sees
            // them.
            if (foundAirway == null && airways.Count > 1)
            {
                try
                {
                    foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => s != null && s.MatchesPoint(fromPoint)) && a.Segments.Any(s => s != null && s.MatchesPoint(toPoint)));
                }
                catch (Exception ex)
                {
                    ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper)).DebugFormat("Error occurred finding airway after merge: {0}", ex.ToString());
                    throw;
                }

            }

            if (foundAirway != null)
            {
                // Builds the result from the identifiers of the two points, not from the point
                // objects.
                return GetAWY(foundAirway, fromPoint.Identifier, toPoint.Identifier);
            }

            // try to find the airway based upon name only, and look again for one holding both points.
            airways = NavRepo.Airways.Where(a => a.Identifier == airwayIdentifier).ToList();
            if (!airways.Any())
            {
                return null;
            }

            if (airways.Count == 1)
            {
                foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => s != null && s.MatchesPoint(fromPoint)) && a.Segments.Any(s => s != null && s.MatchesPoint(toPoint)));
                if (foundAirway == null)
                {
                    return null;
                }
            }

            if (airways.Count > 1)
            {
                try
                {
                    foundAirway = airways.FirstOrDefault(a => a.Segments.Any(s => s != null && s.MatchesPoint(fromPoint)) && a.Segments.Any(s => s != null && s.MatchesPoint(toPoint)));
                }
                catch (Exception ex)
                {
                    ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper)).DebugFormat("Error occurred finding airway after merge: {0}", ex.ToString());
                    throw;
                }
            }

            if (foundAirway != null)
            {
                return GetAWY(foundAirway, fromPoint.Identifier, toPoint.Identifier);
            }

            return null;
        }

        /// <summary>
        /// Finds a reverse AIRWAY found by an identifier and a specific point. This is a clsMapItem, which will later be loaded as a point.
        /// </summary>
        /// <param name="airwayIdentifier">The airway identifier.</param>
        /// <param name="point">The point as a map item.</param>
        /// <returns></returns>
        public clsMapItem FindReverseAWYItemWithPoint(string airwayIdentifier, clsMapItem point, int flightlevel, bool useTacanRoutes)
        {
            if (string.IsNullOrEmpty(airwayIdentifier) || point == null)
            {
                return null;
            }

            var airway = FindReverseAirwayWithPoint(airwayIdentifier, point, flightlevel, useTacanRoutes);
            if (airway == null)
            {
                return null;
            }

            return new clsMapItem(airway);
        }

        /// <summary>
        /// Finds a reverse AIRWAY found by an identifier and a specific point. This is a clsMapItem, which will later be loaded as a point.
        /// </summary>
        /// <param name="airwayIdentifier">The airway identifier.</param>
        /// <param name="mapItem">The point as a map item.</param>
        /// <returns></returns>
        public clsAirWay FindReverseAirwayWithPoint(string airwayIdentifier, clsMapItem mapItem, int flightlevel, bool useTacanRoutes)
        {
            if(string.IsNullOrEmpty(airwayIdentifier) || mapItem == null)
            {
                return null;
            }

            // The map item is wrapped as an EPoint carrying its number, position, id, ICAO code
            // and name so the IPoint overload can match it against airway segments.
            var point = new EPoint(mapItem.Number, mapItem.Position.Latitude, mapItem.Position.Longitude, string.Empty, string.Empty, mapItem.Id, mapItem.Icao, string.Empty, string.Empty, mapItem.Name);
            return FindReverseAirwayWithPoint(airwayIdentifier, point, flightlevel, useTacanRoutes);
        }

        /// <summary>
        /// Finds a reverse AIRWAY found by an identifier and a specific point. This is a generic point, which usually is a NAV point.
        /// </summary>
        /// <param name="airwayIdentifier">The airway identifier.</param>
        /// <param name="point">The point.</param>
        /// <returns></returns>
        public clsAirWay FindReverseAirwayWithPoint(string airwayIdentifier, IPoint point, int flightlevel, bool useTacanRoutes)
        {
            if (string.IsNullOrEmpty(airwayIdentifier) || point == null)
            {
                return null;
            }

            // Tacan routes are filtered here only; FindAirway takes useTacanRoutes and flightlevel
            // but never reads them.
            var airways = NavRepo.Airways.Where(a => a.Identifier == airwayIdentifier && a.Segments.Any(s => s.MatchesPoint(point)) && (useTacanRoutes || !IsTacanRoute(a.Identifier))).ToList();
            if (!airways.Any())
            {
                return null;
            }

            clsAirWay airway = null;
            List<EAirwaySegment> awySegs = null;
            // With several airways of the same name touching the point, the one whose matching
            // segment end lies closest to the point's position wins. bestDistance of -1 means no
            // candidate yet, and ties keep the earlier airway.
            if (airways.Count > 1)
            {
                var bestDistance = -1d;
                EAirway bestAirway = null;
                foreach (var a in airways)
                {
                    var s = a.Segments.FirstOrDefault(b => b.MatchesPoint(point));
                    if (s != null)
                    {
                        // Both ends are checked, so a segment that starts and ends at the point is
                        // scored twice and the smaller distance counts.
                        if (s.FromIdentifier == point.Identifier)
                        {
                            var dist = CalculatedDistance(s.From.Position, point.Position);
                            if (bestDistance < 0 || dist < bestDistance)
                            {
                                bestAirway = a;
                                bestDistance = dist;
                            }
                        }
                        if (s.ToIdentifier == point.Identifier)
                        {
                            var dist = CalculatedDistance(s.To.Position, point.Position);
                            if (bestDistance < 0 || dist < bestDistance)
                            {
                                bestAirway = a;
                                bestDistance = dist;
                            }
                        }
                    }
                }

                if (bestAirway == null)
                {
                    return null;
                }

                awySegs = bestAirway.Segments;
                airway = ConvertToClsAirway(bestAirway);
            }
            else
            {
                var a = airways.First();
                awySegs = a.Segments;
                airway = ConvertToClsAirway(a);
            }

            // The converted airway's segment list is replaced by the reversed one before CDR
            // marking, so CDR flags are computed on the reversed order.
            airway.AwySegments = GetReverseClsAirwaySegments(awySegs).ToList();
            SetCDRStatus(airway, true);

            return airway;
        }

        #region Convert to clsAirWay
        /// <summary>
        /// Converts the airway into a clsAirway.
        /// </summary>
        /// <param name="airway">The airway.</param>
        /// <returns></returns>
        public static clsAirWay ConvertToClsAirway(EAirway airway)
        {
            // Segments are converted first because the FIR list is derived from the finished
            // clsAirWay.
            var awySegs = GetAirwaySegments(airway.Segments).ToList();
            var clsAirway = new clsAirWay(airway.Identifier, awySegs) { IntId = airway.Id };
            clsAirway.Fir = GetAirwayFirList(clsAirway);
            return clsAirway;
        }
        #endregion

        #region Airway Validation Methods

        /// <summary>
        /// Determines whether the identifier provided indicates an airway.
        /// </summary>
        /// <param name="id">The identifier string.</param>
        /// <returns>
        ///   <c>true</c> if the specified identifier is airway; otherwise, <c>false</c>.
        /// </returns>
        public bool IsAirway(string id)
        {
            // An exact, case-sensitive match against the repository's airway identifiers.
            return this.NavRepo.AirwayIdentifiers.Any(a => a == id);
        }
        #endregion

        #region RAD Methods
        /// <summary>
        /// Decides whether a RAD restriction closes this segment for a flight from adep to dest at
        /// the given level. Only RAD elements whose Airway equals the segment's airway identifier
        /// take part; a flightlevel of 0 or below keeps elements of every level. The first element
        /// that closes the segment returns true at once.
        /// </summary>
        public bool IsAirwaySegmentClosedByRAD(EAirwaySegment airwaySegment, clsAPT adep, clsAPT dest, int flightlevel, bool isReverse = false)
        {
            if (!this.NavRepo.RADDataElements.Any(r => r.Airway == airwaySegment.Airway.Identifier))
            {
                return false;
            }

            var allow = false;
            var noallow = false;

            var RADDataElements = this.NavRepo.RADDataElements.Where(r => r.Airway == airwaySegment.Airway.Identifier).ToList();
            if (flightlevel > 0)
            {
                RADDataElements = RADDataElements.Where(r => IsRadElementRelevantInFlightlevel(r, flightlevel)).ToList();
            }

            foreach (var radE in RADDataElements)
            {
                // Reset per element so a Not From/Not To result from an earlier element does not
                // carry into this one.
                allow = false;
                noallow = false;

                var fromPoint = airwaySegment.FromIdentifier;
                var toPoint = airwaySegment.ToIdentifier;
                // For a reversed segment the RAD from/to points are compared against the swapped
                // ends, so a restriction written for one direction applies to the travel
                // direction.
                if (isReverse)
                {
                    fromPoint = airwaySegment.ToIdentifier;
                    toPoint = airwaySegment.FromIdentifier;
                }

                // The element is skipped unless its from point is the segment start or lies
                // elsewhere on the airway; the same rule applies to the to point below.
                if (radE.FromPoint != fromPoint && !DoesAirwayContainRADFromPoint(airwaySegment, radE, isReverse)) { continue; }
                if (radE.ToPoint != toPoint && !DoesAirwayContainRADToPoint(airwaySegment, radE, isReverse)) { continue; }

                // Only From/Only To: the segment stays open only when both departure and
                // destination pass. An empty list is read as "/ALL/".
                if (!string.IsNullOrEmpty(radE.OnlyFrom_AptFIR) || !string.IsNullOrEmpty(radE.OnlyTo_AptFIR))
                {
                    var onlyFrom = string.IsNullOrEmpty(radE.OnlyFrom_AptFIR) ? "/ALL/" : radE.OnlyFrom_AptFIR;
                    var allowedFrom = CheckOnlyNot(onlyFrom, adep);
                    
                    // A non-empty exception list combines with the Only result: allowedFrom stays
                    // true only when adep is also not in the exception list.
                    if (!string.IsNullOrEmpty(radE.ExceptAptFIR_OnlyFrom))
                        allowedFrom = allowedFrom && !CheckOnlyNot(radE.ExceptAptFIR_OnlyFrom, adep);

                    // Starts true, so an element with only an OnlyFrom list and no OnlyTo list
                    // reads the missing OnlyTo list as "/ALL/".
                    var allowedTo = true;

                    if (!string.IsNullOrEmpty(radE.OnlyTo_AptFIR))
                    {
                        var onlyTo = string.IsNullOrEmpty(radE.OnlyTo_AptFIR) ? "/ALL/" : radE.OnlyTo_AptFIR;
                        allowedTo = CheckOnlyNot(onlyTo, dest);
                        if (!string.IsNullOrEmpty(radE.ExceptAptFIR_OnlyTo))
                            allowedTo = allowedTo && !CheckOnlyNot(radE.ExceptAptFIR_OnlyTo, dest);
                    }

                    if (!allowedFrom || !allowedTo)
                        return true;
                }

                // Not From and Not To are treated different, since they'll get a special treatment and don't get treated like the only from/to values
                if (!string.IsNullOrEmpty(radE.NotFrom_AptFIR) || !string.IsNullOrEmpty(radE.NotTo_AptFIR))
                {
                    var notFrom = string.IsNullOrEmpty(radE.NotFrom_AptFIR) ? "/ALL/" : radE.NotFrom_AptFIR;
                    allow = CheckOnlyNot(notFrom, adep);
                    if (!string.IsNullOrEmpty(radE.ExceptAptFIR_NotFrom))
                        allow = allow && !CheckOnlyNot(radE.ExceptAptFIR_NotFrom, adep);

                    // A Not From match with no Not To list closes the segment on departure alone.
                    if (allow && string.IsNullOrEmpty(radE.NotTo_AptFIR))
                        return true;

                    if (!string.IsNullOrEmpty(radE.NotTo_AptFIR))
                    {
                        var notTo = string.IsNullOrEmpty(radE.NotTo_AptFIR) ? "/ALL/" : radE.NotTo_AptFIR;
                        noallow = CheckOnlyNot(notTo, dest);
                        // Here a destination found in the exception list clears the Not To match,
                        // as the Not From exception above does for the departure.
                        if (!string.IsNullOrEmpty(radE.ExceptAptFIR_NotTo) && CheckOnlyNot(radE.ExceptAptFIR_NotTo, dest))
                            noallow = false;
                    }
                    // Both the departure and the destination must match the Not lists to close the
                    // segment. Otherwise the next element is checked.
                    if (allow && noallow) { return true; }
                    continue;
                }

            }

            // Reached only when no element returned early. allow and noallow are reset for every
            // element, so this reflects the last element processed, and is false when the filtered
            // list is empty.
            return allow && noallow;
        }
        #endregion

        #region CDR Methods
        /// <summary>
        /// Sets the CDR status of a airway.
        /// </summary>
        /// <param name="airway">The airway.</param>
        public void SetCDRStatus(clsAirWay airway, bool shouldCheckReverseDirection = true)
        {
            // A missing or empty segment list leaves the airway unchanged.
            if (airway == null || airway.AwySegments == null || !airway.AwySegments.Any())
            {
                return;
            }

            foreach (var seg in airway.AwySegments)
            {
                SetCDRStatus(seg, airway, shouldCheckReverseDirection);
            }
        }

        public void SetCDRStatus(clsAirWaySegment airwaySegment, clsAirWay airway, bool shouldCheckReverseDirection)
        {
            if (airwaySegment == null)
            {
                return;
            }

            // CDR entries are grouped by identifier, and every group whose key matches this
            // segment's airway is examined.
            var matchingCdrIdentifiers = NavRepo.CDRAirways
                .Where(kvp => this.DoesAirwayIdentifierMatchesCDRIdentifier(kvp.Key, airwaySegment.ID));
            
            var cdrItemsAll = matchingCdrIdentifiers.Select(i => i.Value);
            foreach (var cdrItems in cdrItemsAll)
            {
                // look if the awySegment.from or awySegment.to applies to a CDR airway.
                // if so, then match this with our already filled list of awySegments. Check if one of those from the 
                // CDR list is the same, then it's the CDR one to select.
                // Only affects the segments after the current segment, if we match on the toPoint.
                var cdrItem = cdrItems.FirstOrDefault(x => !this.DoesRouteStringContainPoint(x.Route, 0) && this.DoesPointMatchesCDRFromPoint(x, airwaySegment.NAVId) && this.DoesThisOrPreviousAirwaySegmentsMatchCDRFromPoint(airwaySegment, airway, x) && this.DoesThisOrFollowingAirwaySegmentsMatchCDRToPoint(airwaySegment, airway, x));
                if (cdrItem != null)
                {
                    airwaySegment.CDR = true;
                }

                // also check the reverse directions if initially no match is found. This can limit the amount that CDR
                // flags get set.
                if (shouldCheckReverseDirection)
                {
                    // Reverse check: any CDR route point appearing at or after this segment marks
                    // it. This runs even when the forward check already matched; it can only set
                    // the flag and never clears it.
                    cdrItem = cdrItems.FirstOrDefault(x => !this.DoesRouteStringContainPoint(x.Route, 0) && this.DoesPointMatchesCDRFromPoint(x, airwaySegment.NAVId) && this.DoesThisOrFollowingAirwaySegmentsMatchAnyCDRPoints(airwaySegment, airway, x));
                    if (cdrItem != null)
                    {
                        airwaySegment.CDR = true;
                    }
                }
            }
        }

        /// <summary>
        /// Walks the segments in order and stops at the first segment carrying our NAVId. The
        /// result is true only if the CDR from point appears at or before that segment. Passing
        /// shouldCheckReverseSegments walks a reversed copy, so the airway's own list is never
        /// reordered.
        /// </summary>
        private bool DoesThisOrPreviousAirwaySegmentsMatchCDRFromPoint(clsAirWaySegment airwaySegment, clsAirWay airway, ECDRData cdrItem, bool shouldCheckReverseSegments = false)
        {
            if (airwaySegment == null || airway == null || airway.AwySegments == null || cdrItem == null)
            {
                return false;
            }

            var airwaySegments = new List<clsAirWaySegment>(airway.AwySegments);
            if (shouldCheckReverseSegments)
            {
                airwaySegments.Reverse();
            }

            foreach (var seg in airwaySegments)
            {
                // If there is a match, then it's us.
                if (seg.PtId == cdrItem.FromPoint)
                {
                    return true;
                }

                // Otherwise, try to find a match, where a segment is aligned vertically with our airwaySegment.NAVId
                // If there is no match with that NAVId, it means that this isn't the start point.
                if (seg.NAVId == airwaySegment.NAVId)
                {
                    return seg.PtId == cdrItem.FromPoint;
                }
            }

            return false;
        }

        private bool DoesThisOrPreviousAirwaySegmentsMatchAnyCDRPoints(clsAirWaySegment airwaySegment, clsAirWay airway, ECDRData cdrItem, bool shouldCheckReverseSegments = false)
        {
            if (airwaySegment == null || airway == null || airway.AwySegments == null || cdrItem == null)
            {
                return false;
            }

            var airwaySegments = new List<clsAirWaySegment>(airway.AwySegments);
            if (shouldCheckReverseSegments)
            {
                airwaySegments.Reverse();
            }

            foreach (var seg in airwaySegments)
            {
                // If there is a match, then it's us.
                if (cdrItem.Route.Contains("/" + seg.PtId + "/"))
                {
                    return true;
                }

                // Otherwise, try to find a match, where a segment is aligned vertically with our airwaySegment.NAVId
                // If there is no match with that NAVId, it means that this isn't the start point.
                if (seg.NAVId == airwaySegment.NAVId)
                {
                    return cdrItem.Route.Contains("/" + seg.PtId + "/");
                }
            }

            return false;
        }

        /// <summary>
        /// match stays set from our segment onward, so only that segment and later ones can supply
        /// the CDR to point. The result is false if no segment carries our NAVId.
        /// </summary>
        private bool DoesThisOrFollowingAirwaySegmentsMatchCDRToPoint(clsAirWaySegment airwaySegment, clsAirWay airway, ECDRData cdrItem, bool shouldCheckReverseSegments = false)
        {
            if (airwaySegment == null || airway == null || airway.AwySegments == null || cdrItem == null)
            {
                return false;
            }

            var match = false;
            var airwaySegments = new List<clsAirWaySegment>(airway.AwySegments);
            if (shouldCheckReverseSegments)
            {
                airwaySegments.Reverse();
            }

            foreach (var seg in airwaySegments)
            {
                // Once the segment with our NAVId is reached, the following segments are checked
                // for the cdrItem.ToPoint.
                if (seg.NAVId == airwaySegment.NAVId)
                {
                    match = true;
                }

                if (match && seg.PtId == cdrItem.ToPoint)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Like the to-point check, but any point named in the CDR route string counts from our
        /// segment onward.
        /// </summary>
        private bool DoesThisOrFollowingAirwaySegmentsMatchAnyCDRPoints(clsAirWaySegment airwaySegment, clsAirWay airway, ECDRData cdrItem, bool shouldCheckReverseSegments = false)
        {
            if (airwaySegment == null || airway == null || airway.AwySegments == null || cdrItem == null)
            {
                return false;
            }

            var match = false;
            var airwaySegments = new List<clsAirWaySegment>(airway.AwySegments);
            if (shouldCheckReverseSegments)
            {
                airwaySegments.Reverse();
            }

            foreach (var seg in airwaySegments)
            {
                // Once the segment with our NAVId is reached, the following segments are checked
                // against the points of the CDR route.
                if (seg.NAVId == airwaySegment.NAVId)
                {
                    match = true;
                }

                if (match && cdrItem.Route.Contains("/" + seg.PtId + "/"))
                {
                    return true;
                }
            }

            return false;
        }
        
        #endregion

        #endregion

    }
}
