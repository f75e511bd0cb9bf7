/*
 * Turns airway segment entities into ordered runs between two waypoints, and holds the checks that
 * test RAD and CDR restrictions against an airway. The runs come out as legacy clsAirWaySegment
 * records or as reversed EAirwaySegment entities. The ordering methods first scan the stored
 * segment order from fromPt to toPt. If that fails they walk a reversed copy, where the To and
 * From points swap roles and each reverse converter uses the reverse minimum flight level when one
 * is set. The RAD and CDR checks copy the segment's own airway list and reverse it when asked.
 * They then find the given segment in it to decide whether a restriction point lies before or
 * after that segment.
 */
using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.NavigationDataManager
{
    public partial class NavigationDataHelper
    {
        #region Private Methods


        /// <summary>
        /// Returns ordered list (points from start to end) of airway segments between the two given waypoints
        /// </summary>
        private List<clsAirWaySegment> GetOrderedAirwaySegments(List<EAirwaySegment> segments, string fromPt, string toPt)
        {
            // Example with stored segments A→B, B→C, C→D, fromPt B and toPt D: the forward scan
            // adds B→C and C→D, then adds an end entry built from C→D and marked OneWay "E".
            var retval = new List<clsAirWaySegment>();
            // The forward pass is tried only when some segment starts at fromPt and some segment
            // ends at toPt, in any order.
            if (segments.Any(s => s.FromIdentifier == fromPt)
                && segments.Any(s => s.ToIdentifier == toPt))
            {
                var foundFromPt = false;
                var foundEndPt = false;

                foreach (var segment in segments)
                {
                    if (segment.FromIdentifier == fromPt)
                    {
                        foundFromPt = true;
                    }

                    if (foundFromPt)
                    {
                        retval.Add(ConvertToAirwaySegment(segment));
                    }

                    // This check runs even before fromPt is seen, so a segment ending at toPt that
                    // comes first stops the scan without setting foundFromPt, and control falls
                    // through to the reverse attempt.
                    if (segment.ToIdentifier == toPt)
                    {
                        foundEndPt = true;
                        var airwayEndSegment = ConvertToAirwayEndSegment(segment);
                        // The end entry is marked "E" whatever the converter set, so it can be
                        // told apart from the intermediate entries.
                        airwayEndSegment.OneWay = "E";
                        retval.Add(airwayEndSegment);
                        break;
                    }
                }

                if (foundFromPt && foundEndPt)
                {
                    return retval;
                }
            }

            // Reverse case: fromPt is some segment's To point and toPt is some segment's From
            // point. With fromPt D and toPt B over A→B, B→C, C→D, the reversed walk adds points D
            // and C, then an end entry at B.
            if(segments.Any(s => s.ToIdentifier == fromPt)
                && segments.Any(s => s.FromIdentifier == toPt))
            {
                // Starts a new list so that entries left by an unfinished forward scan are
                // dropped.
                retval = new List<clsAirWaySegment>();

                var foundFromPt = false;
                var foundEndPt = false;

                var reverseSegments = new List<EAirwaySegment>(segments);
                reverseSegments.Reverse();

                foreach (var segment in reverseSegments)
                {
                    if (segment.ToIdentifier == fromPt)
                    {
                        foundFromPt = true;
                    }

                    if (foundFromPt)
                    {
                        retval.Add(ConvertToReverseClsAirwaySegment(segment));
                    }

                    if (segment.FromIdentifier == toPt)
                    {
                        foundEndPt = true;
                        var airwayEndSegment = ConvertToReverseAirwayEndSegment(segment);
                        airwayEndSegment.OneWay = "E";
                        retval.Add(airwayEndSegment);
                        break;
                    }
                }

                // The reverse branch returns its list even if the end point was never reached.
                return retval;
            }

            // Reached when neither direction matched fully. It returns the list in the state the
            // forward scan left it.
            return retval;
        }

        /// <summary>
        /// Same start and end rules as GetOrderedAirwaySegments, but it returns EAirwaySegment
        /// entities and adds no end marker. Forward runs keep the stored segments themselves, and
        /// reverse runs build new swapped segments.
        /// </summary>
        private List<EAirwaySegment> GetNewOrderedAirwaySegments(List<EAirwaySegment> segments, string fromPt,
            string toPt)
        {
            var retval = new List<EAirwaySegment>();
            if (segments.Any(s => s.FromIdentifier == fromPt)
                && segments.Any(s => s.ToIdentifier == toPt))
            {
                var foundFromPt = false;
                foreach (var segment in segments)
                {
                    if (segment.FromIdentifier == fromPt)
                    {
                        foundFromPt = true;
                    }

                    if (foundFromPt)
                    {
                        retval.Add(segment);
                    }

                    if (segment.ToIdentifier == toPt)
                    {
                        break;
                    }
                }
            }
            else if (segments.Any(s => s.ToIdentifier == fromPt)
                     && segments.Any(s => s.FromIdentifier == toPt))
            {
                var foundFromPt = false;

                var referenceSegments = new List<EAirwaySegment>(segments);
                // Every reversed segment shares this one new airway, built from the first stored
                // segment's airway identifier and area code.
                var referenceAirway = new EAirway(segments.First().Airway.Identifier, segments.First().Airway.AreaCode);
                referenceSegments.Reverse();

                foreach (var segment in referenceSegments)
                {
                    if (segment.ToIdentifier == fromPt)
                    {
                        foundFromPt = true;
                    }

                    if (foundFromPt)
                    {
                        // A negated order keeps the reversed run in its own order when sorted by
                        // Order. For example, stored orders 10, 20, 30 become -30, -20, -10.
                        var order = (short)(-segment.Order);
                        // The reverse minimum level is used as the new minimum when it is set.
                        // Otherwise the forward minimum is used.
                        var reverseMinFl = segment.MinFlightLevelReverse;
                        if (string.IsNullOrEmpty(reverseMinFl))
                            reverseMinFl = segment.MinFlightLevel;

                        // The To and From points are swapped and the direction code is reversed.
                        // The original forward minimum is passed as a further argument after the
                        // chosen minimum.
                        var tempAirwaySegment = new EAirwaySegment(segment.To, segment.From, GetReverseDirectionCode(segment.Direction), segment.Level,
                            segment.MaxFlightLevel, reverseMinFl, segment.MinFlightLevel, segment.RouteType, segment.DescriptionCode,
                            order, segment.CruiseTable, referenceAirway);
                        retval.Add(tempAirwaySegment);
                    }

                    if (segment.FromIdentifier == toPt)
                    {
                        break;
                    }
                }
            }

            return retval;
        }

        /// <summary>
        /// Builds the legacy record for the segment's To point, since in a reversed walk that is
        /// where the segment starts. The course is measured from To toward From. Returns null for a
        /// null segment.
        /// </summary>
        private static clsAirWaySegment ConvertToReverseClsAirwaySegment(EAirwaySegment segment)
        {
            clsAirWaySegment clsAirwaySegment = null;
            if (segment == null)
                return clsAirwaySegment;

            // The two altitude strings are always "0". Only the integer levels come from the
            // segment.
            string minAlt = "0", initAlt = "0";
            int minLvl;
            // A set reverse minimum wins over the forward minimum, as in the other reverse
            // converters.
            if (string.IsNullOrEmpty(segment.MinFlightLevelReverse))
                TryGetFlightlevelAsInteger(segment.MinFlightLevel, out minLvl);
            else
                TryGetFlightlevelAsInteger(segment.MinFlightLevelReverse, out minLvl);

            TryGetFlightlevelAsInteger(segment.MaxFlightLevel, out int maxLvl);
            
            clsAirwaySegment = new clsAirWaySegment(segment.Airway.Identifier, segment.ToIdentifier, minAlt, minLvl, maxLvl, initAlt,
                segment.To.Position.CalcAngleTo(segment.From.Position).Degree, GetAirwaySegmentOneway(segment, true),
                segment.To.ICAO, segment.To.Position.Latitude, segment.To.Position.Longitude, GetAirwaySegmentDirection(segment, true),
                segment.To.FIR, false, false)
            {
                RecordId = segment.Id,
                NAVId = segment.To.PointId,
                CruiseTable = segment.CruiseTable
            };

            return clsAirwaySegment;
        }

        /// <summary>
        /// Works on a clone, so the caller's segment is left unchanged. The clone gets swapped
        /// endpoints and a reversed direction. Its min and max levels are rewritten as the integers
        /// parsed by TryGetFlightlevelAsInteger. MinFlightLevelReverse on the clone is not changed.
        /// </summary>
        public static EAirwaySegment ConvertToReverseAirwaySegment(EAirwaySegment segment)
        {
            EAirwaySegment reversedSegment = null;
            if (segment == null)
                return reversedSegment;

            reversedSegment = segment.Clone();
            
            int minLvl;
            if (string.IsNullOrEmpty(reversedSegment.MinFlightLevelReverse))
                TryGetFlightlevelAsInteger(reversedSegment.MinFlightLevel, out minLvl);
            else
                TryGetFlightlevelAsInteger(reversedSegment.MinFlightLevelReverse, out minLvl);

            TryGetFlightlevelAsInteger(reversedSegment.MaxFlightLevel, out int maxLvl);

            reversedSegment.From = segment.To;
            reversedSegment.To = segment.From;
            reversedSegment.Direction = GetReverseDirection(segment.Direction);
            reversedSegment.MinFlightLevel = minLvl.ToString();
            reversedSegment.MaxFlightLevel = maxLvl.ToString();

            return reversedSegment;
        }

        /// <summary>
        /// Builds the closing record of a reversed run from the segment's From point, which is
        /// where a reversed walk ends. Unlike ConvertToReverseClsAirwaySegment, the course here is
        /// measured from From toward To.
        /// </summary>
        public static clsAirWaySegment ConvertToReverseAirwayEndSegment(EAirwaySegment segment)
        {
            clsAirWaySegment clsAirwaySegment = null;
            if (segment == null)
                return clsAirwaySegment;
            
            string minAlt = "0", initAlt = "0";
            int minLvl;

            if (string.IsNullOrEmpty(segment.MinFlightLevelReverse))
                TryGetFlightlevelAsInteger(segment.MinFlightLevel, out minLvl);
            else
                TryGetFlightlevelAsInteger(segment.MinFlightLevelReverse, out minLvl);

            TryGetFlightlevelAsInteger(segment.MaxFlightLevel, out int maxLvl);

            clsAirwaySegment = new clsAirWaySegment(segment.Airway.Identifier, segment.FromIdentifier, minAlt, minLvl, maxLvl, initAlt,
                segment.From.Position.CalcAngleTo(segment.To.Position).Degree, GetAirwaySegmentOneway(segment, true),
                segment.From.ICAO, segment.From.Position.Latitude, segment.From.Position.Longitude, GetAirwaySegmentDirection(segment, true),
                segment.From.FIR, false, false)
            {
                RecordId = segment.Id,
                NAVId = segment.From.PointId,
                CruiseTable = segment.CruiseTable
            };

            return clsAirwaySegment;
        }

        /// <summary>
        /// Checks if an Airway Segment contains the FromPoint of a Rad-Element
        /// </summary>
        private bool DoesAirwayContainRADFromPoint(EAirwaySegment airwaySegment, ERADData radElement, bool isReverse)
        {
            //only return true when the from point of the RAD element
            //appears above the given airway segment in the list of airway segments

            var airwaySegments = new List<EAirwaySegment>(airwaySegment.Airway.Segments);

            // When the airway is walked in reverse, each segment's To point is its start, as
            // chosen below.
            if (isReverse)
                airwaySegments.Reverse();

            foreach (var airwayElement in airwaySegments)
            {
                var segmentFromPosition = isReverse ? airwayElement.ToIdentifier : airwayElement.FromIdentifier;

                // Reaching the given segment ends the search with false. Because this test comes
                // before the RAD test, the given segment's own start point does not count. Example
                // over A→B, B→C, C→D with segment C→D: RAD FromPoint B gives true and C gives
                // false.
                if (airwayElement.FromIdentifier == airwaySegment.FromIdentifier
                    && airwayElement.ToIdentifier == airwaySegment.ToIdentifier)
                {
                    return false;
                }

                if (segmentFromPosition == radElement.FromPoint)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Checks if an Airway Segment contains the ToPoint of a Rad-Element
        /// </summary>
        private bool DoesAirwayContainRADToPoint(EAirwaySegment airwaySegment, ERADData radElement, bool isReverse)
        {
            //only return true when the to point of the RAD element
            //appears below the given airway segment in the list of airway segments
            var radPointFound = false;

            // A copy is reversed so that the airway's own segment list keeps its order.
            var airwaySegments = new List<EAirwaySegment>(airwaySegment.Airway.Segments);

            if (isReverse)
                airwaySegments.Reverse();

            foreach (var airwayElement in airwaySegments)
            {
                // Only segments after the given one are checked, because the flag is set after
                // this test on the matching segment. Example over A→B, B→C, C→D with segment A→B:
                // RAD ToPoint D gives true, and B, the end of the given segment, gives false.
                if (radPointFound)
                {
                    // The end point of a segment is its To point, or its From point when walking
                    // in reverse.
                    var segmentFromPosition = isReverse ? airwayElement.FromIdentifier : airwayElement.ToIdentifier;

                    if (segmentFromPosition == radElement.ToPoint)
                        return true;
                }

                if (airwayElement.FromIdentifier == airwaySegment.FromIdentifier
                    && airwayElement.ToIdentifier == airwaySegment.ToIdentifier)
                {
                    radPointFound = true;
                }
            }

            return false;
        }

        /// <summary>
        /// Checks if the given Rad-Element is above or below the given Flightlevel
        /// </summary>
        private bool IsRadElementRelevantInFlightlevel(ERADData radData, int flightlevel)
        {
            var retval = false;

            // A null RAD entry or a level of zero or less is never relevant.
            if (radData == null || flightlevel <= 0)
                return retval;

            // With no bounds at all, the restriction applies at every positive level.
            if (string.IsNullOrEmpty(radData.FromFL) && string.IsNullOrEmpty(radData.ToFL))
                return true;

            var minFlightlevel = 0;

            // Example: a FromFL of 100 and a level of 90 returns false at once. An empty ToFL
            // leaves the upper bound open, so no upper check is made.
            if (int.TryParse(string.IsNullOrEmpty(radData.FromFL) ? "0" : radData.FromFL, out minFlightlevel))
            {
                // If FromFL is present but not a number, this step is skipped, retval stays false,
                // and only a parsable ToFL can make the result true.
                retval = flightlevel >= minFlightlevel;

                if (retval == false)
                    return retval;
            }

            var maxFlightlevel = 0;

            // Example: FromFL 100, ToFL 245, level 250 passes the lower check but fails here, so
            // the result is false.
            if (!string.IsNullOrEmpty(radData.ToFL) && int.TryParse(radData.ToFL, out maxFlightlevel))
            {
                retval = flightlevel <= maxFlightlevel;
            }

            return retval;
        }

        /// <summary>
        /// Checks if the given Airway Segment or the folloing Airway Segments starts (ToPoint) with the ToPoint of the CDR Entry
        /// </summary>
        private bool DoesThisOrFollowingAirwaySegmentsMatchCDRToPoint(EAirwaySegment airwaySegment, ECDRData cdrItem, bool shouldCheckReverseSegments = false)
        {
            // Null inputs or a segment without an airway give false.
            if (airwaySegment == null || airwaySegment.Airway == null || cdrItem == null)
                return false;

            var hasStartedToCheck = false;

            List<EAirwaySegment> airwaySegments = null;
            if (shouldCheckReverseSegments)
            {
                airwaySegments = new List<EAirwaySegment>(airwaySegment.Airway.Segments);
                airwaySegments.Reverse();
            }
            else
            {
                airwaySegments = new List<EAirwaySegment>(airwaySegment.Airway.Segments);
            }

            foreach (var airwayElement in airwaySegments)
            {
                // Segments are matched by Id here, not by identifiers. The flag is set before the
                // point test, so the given segment itself is checked too.
                if (airwayElement.Id == airwaySegment.Id)
                    hasStartedToCheck = true;

                // In reverse the segment's From point is where it ends, so that is compared with
                // the CDR ToPoint.
                if (shouldCheckReverseSegments)
                {
                    if (hasStartedToCheck && airwayElement.FromIdentifier == cdrItem.ToPoint)
                        return true;
                }
                else if (hasStartedToCheck && airwayElement.ToIdentifier == cdrItem.ToPoint)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Checks if the given Airway Segment or the previous Airway Segments starts (FromPoint) with the FromPoint of the CDR Entry
        /// </summary>
        private bool DoesThisOrPreviousAirwaySegmentsMatchCDRFromPoint(EAirwaySegment airwaySegment, ECDRData cdrItem, bool shouldCheckReverseSegments = false)
        {
            if (airwaySegment == null || airwaySegment.Airway == null || cdrItem == null)
                return false;

            List<EAirwaySegment> airwaySegments = null;
            if (shouldCheckReverseSegments)
            {
                airwaySegments = new List<EAirwaySegment>(airwaySegment.Airway.Segments);
                airwaySegments.Reverse();
            }
            else
            {
                airwaySegments = new List<EAirwaySegment>(airwaySegment.Airway.Segments);
            }

            foreach (var airwayElement in airwaySegments)
            {
                // At the given segment (found by Id) the answer is decided by its own start point.
                // Any earlier segment whose start matches has already returned true.
                if (airwayElement.Id == airwaySegment.Id)
                {
                    if (shouldCheckReverseSegments)
                        return airwayElement.ToIdentifier == cdrItem.FromPoint;
                    else
                        return airwayElement.FromIdentifier == cdrItem.FromPoint;
                }

                if (shouldCheckReverseSegments)
                {
                    if (airwayElement.ToIdentifier == cdrItem.FromPoint)
                        return true;
                }
                else if (airwayElement.FromIdentifier == cdrItem.FromPoint)
                    return true;
            }

            // Also reached when no segment in the airway has the given Id.
            return false;
        }
        #endregion // Private Methods
    }
}
