/*
 * Resolves Australian organised track (AUSOTS) data into clsSRSData results for a flight between
 * two airports. The public methods pick tracks by matching the track id's first or second letter
 * against the key whose mapped airport is the departure or destination. Each chosen track goes
 * through the private per-track ProcessAUSOTS. That method resolves every track point to a
 * position and FIR, one point after another, since each lookup searches near the previous point.
 * It then sets the track's start waypoint, processes the connecting routes, and converts the
 * track. Track-level work runs in parallel tasks that add to a shared list under a lock.
 */
using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using SelnoTix.Legacy.MapItems;

namespace SelnoTix.NavigationDataManager
{
    public partial class NavigationDataHelper
    {

        #region Public Methods
        /// <summary>
        /// Starts one task per non-null track and waits for all of them. Result order follows task
        /// completion, not list order.
        /// </summary>
        public List<clsSRSData> ProcessAUSOTS(clsAPT adep, clsAPT dest, List<clsAUSOTSData> AUSOTSList,
            int Flightlevel, bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
        {
            List<clsSRSData> retval = new List<clsSRSData>();

            try
            {
                List<Task> processAusotsTasks = new List<Task>();

                foreach (clsAUSOTSData ausots in AUSOTSList)
                {
                    if (ausots != null)
                    {
                        Task processAlmostNatTask = Task.Run(() =>
                        {
                            // The destination test uses the second character of the track id. For
                            // example, track id "ac" upper-cases to "AC", and its "C" is compared
                            // with each key. It matches only when dest.Id equals
                            // s_AustralianAirportCodes["C"].
                            if (dest.Id.StartsWith("Y") || dest.Id.StartsWith("NZ"))
                            {
                                foreach (string key in s_AustralianAirportCodes.Keys)
                                {
                                    // A track id shorter than two characters makes Substring
                                    // throw. Task.WaitAll then rethrows that as an
                                    // AggregateException, which the catch below wraps.
                                    if (ausots.TrackId.ToUpperInvariant().Substring(1, 1) == key &&
                                        dest.Id == s_AustralianAirportCodes[key])
                                    {
                                        clsSRSData tempRetVal = this.ProcessAUSOTS(adep, dest, ausots,
                                            Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);
                                        // Results are added under a lock because several tasks add
                                        // to the same list.
                                        if (tempRetVal != null)
                                            lock (retval)
                                                retval.Add(tempRetVal);
                                    }
                                }
                            }

                            // The departure test uses the first character. If both the departure
                            // and destination tests match, the track is processed twice and gives
                            // two results.
                            if (adep.Id.StartsWith("Y") || adep.Id.StartsWith("NZ"))
                            {
                                foreach (string key in s_AustralianAirportCodes.Keys)
                                {
                                    if (ausots.TrackId.ToUpperInvariant().StartsWith(key) &&
                                        adep.Id == s_AustralianAirportCodes[key])
                                    {
                                        clsSRSData tempRetVal = this.ProcessAUSOTS(adep, dest, ausots,
                                            Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);
                                        if (tempRetVal != null)
                                            lock (retval)
                                                retval.Add(tempRetVal);
                                    }
                                }
                            }
                        });

                        processAusotsTasks.Add(processAlmostNatTask);
                    }
                }

                // Exceptions from any task surface here and are wrapped with the method name.
                Task.WaitAll(processAusotsTasks.ToArray());

                return retval;
            }
            catch (Exception ex)
            {
                throw new Exception("NAVDataHelper - ProcessAUSOTS", ex);
            }
        }

        /// <summary>
        /// Mirror of ProcessAUSOTS for the opposite direction: the destination is matched by the
        /// first character of the track id and the departure by the second.
        /// </summary>
        public List<clsSRSData> ProcessOppositeAUSOTS(clsAPT adep, clsAPT dest, List<clsAUSOTSData> AUSOTSList, int Flightlevel, bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
        {
            List<clsSRSData> retval = new List<clsSRSData>();

            try
            {
                List<Task> processAusotsTasks = new List<Task>();

                foreach (clsAUSOTSData ausots in AUSOTSList)
                {
                    if (ausots != null)
                    {
                        Task processOppositeAlmostNatTask = Task.Run(() =>
                        {
                            if (dest.Id.StartsWith("Y") || dest.Id.StartsWith("NZ"))
                            {
                                foreach (string key in s_AustralianAirportCodes.Keys)
                                {
                                    if (ausots.TrackId.ToUpperInvariant().StartsWith(key) && dest.Id == s_AustralianAirportCodes[key])
                                    {
                                        clsSRSData tempRetVal = this.ProcessAUSOTS(adep, dest, ausots, Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);
                                        if (tempRetVal != null)
                                            lock (retval)
                                                retval.Add(tempRetVal);
                                    }
                                }
                            }

                            if (adep.Id.StartsWith("Y") || adep.Id.StartsWith("NZ"))
                            {
                                foreach (string key in s_AustralianAirportCodes.Keys)
                                {
                                    if ((ausots.TrackId.ToUpperInvariant().Substring(1, 1) == key) && adep.Id == s_AustralianAirportCodes[key])
                                    {
                                        clsSRSData tempRetVal = this.ProcessAUSOTS(adep, dest, ausots, Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);
                                        if (tempRetVal != null)
                                            lock (retval)
                                                retval.Add(tempRetVal);
                                    }
                                }
                            }
                        });

                        processAusotsTasks.Add(processOppositeAlmostNatTask);
                    }
                }

                Task.WaitAll(processAusotsTasks.ToArray());
                return retval;
            }
            catch (Exception ex)
            {
                throw new Exception("NAVDataHelper - ProcessOppositeAUSOTS", ex);
            }
        }

        #endregion //Public Methods

        #region Private Methods
        /// <summary>
        /// Returns null for a null track. Point positions and FIRs are written back into the
        /// track's point objects, and the track's StartPoint is set, so the caller's track is
        /// changed.
        /// </summary>
        private clsSRSData ProcessAUSOTS(clsAPT adep, clsAPT dest, clsAUSOTSData AUSOTSTrack, 
            int Flightlevel, bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
        {
            DateTime functionStart = DateTime.Now;
            // This variable is shared by all point tasks. The tasks run one after another in point
            // order, so each point sees the position written for the points before it.
            clsPosition prevPosition = null;

            if (AUSOTSTrack == null)
                return null;
            
            List<Task> processTasks = new List<Task>();
            foreach (var ap in AUSOTSTrack.AUSOTSPoints)
            {
                // Each point task is waited on at once, so points resolve strictly in list order.
                // The lambda captures this iteration's point.
                Task t = Task.Run(() =>
                {
                    clsMapItem mapItem = null;
                    string apid = ap.ID;

                    if(prevPosition == null)
                    {
                        // Until a position is known, candidates are ranked by
                        // GetAusotsOrderedNavItems and the first one is taken.
                        List<clsMapItem> navMapItems = FindNavMapItemsFromNAV2(apid);
                        if(navMapItems.Any())
                        {
                            mapItem = GetAusotsOrderedNavItems(navMapItems).FirstOrDefault();
                        }
                    }
                    else
                    {
                        // After a point has been placed, the candidate closest to that position is
                        // chosen.
                        mapItem = FindClosestNavMapItem(apid, prevPosition, false);
                    }
                    string fir = string.Empty;

                    if (mapItem == null)
                    {
                        // An id that is itself a coordinate string gives the position directly,
                        // with an empty FIR.
                        if (clsPosition.IsPosition(apid) == true)
                        {
                            prevPosition = clsPosition.GetPositionFromString(apid);
                        }
                    }
                    else
                    {
                        prevPosition = mapItem.Position;
                        if(mapItem.Item is clsNAVItem navItem)
                            fir = navItem.FIR;
                    }

                    // A point that resolves to nothing keeps the previous point's position and
                    // gets an empty FIR. The position stays unset only while no earlier point has
                    // resolved.
                    if (prevPosition != null)
                    {
                        ap.Position = prevPosition;
                        ap.FIR = fir;
                    }
                });
                processTasks.Add(t);
                t.Wait();
            }

            Task.WaitAll(processTasks.ToArray());
            
            TimeSpan functionEnd = DateTime.Now.Subtract(functionStart);

            ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper)).DebugFormat("AUSOTS Track processed in {0} milliseconds", functionEnd.TotalMilliseconds);


            // The start waypoint is searched near the first point's resolved position, which may
            // be null if that point did not resolve.
            if (AUSOTSTrack.AUSOTSPoints.Any())
            {
                var ap = AUSOTSTrack.AUSOTSPoints.First();
                AUSOTSTrack.StartPoint = FindClosestWaypoint(ap.ID, ap.Position, true);
            }
                
            // Connecting routes are processed after the track points, then the track itself is
            // converted to the result.
            ProcessAUSOTSRoutes(adep, dest, AUSOTSTrack, Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);
            return GetSRSFromAUSOTS(AUSOTSTrack);
        }



        /// <summary>
        /// Prozess all Routes
        /// </summary>
        private void ProcessAUSOTSRoutes(clsAPT adep, clsAPT dest, clsAUSOTSData ausots,
            int flightlevel, bool useTacanRoutes, clsPosition origBlPos, clsPosition origTrPos)
        {
            try
            {
                // Only routes that link to the track are rebuilt. These are routes that start at
                // the track's last point, start at the departure airport, or end at the
                // destination airport.
                for (int errVar = 0; errVar <= ausots.Rts.Count - 1; errVar++)
               {
                    clsAUSOTSData rt = ausots.Rts[errVar];

                    if (rt.FirstPoint().ID == ausots.LastPoint().ID || rt.FirstPoint().ID == adep.Id || rt.LastPoint().ID == dest.Id)
                    {
                        // The route's points are replaced by the list built for this flight's
                        // airports, level and TACAN setting.
                        var ttbb = GetPointsFromAUSOTSRt(adep, dest, rt, flightlevel, useTacanRoutes, origBlPos, origTrPos);
                        rt.AUSOTSPoints = ttbb;
                        var tt = GetSRSFromAUSOTS(rt);
                        if (tt != null) 
                            tt.IsMNPSTrack = false;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception("NAVDataHelper - ProcessAUSOTSRoutes", ex);
            }
        }

        #endregion // Private Methods


        #region Private Helper Methods

        /// <summary>
        /// Sorts by latitude distance from AusotsLatRef ascending, then by longitude distance from
        /// AusotsLonRef descending. For example, two items at latitude -20 with longitudes 130
        /// (distance 5) and 150 (distance 25) come out with 150 first. A longitude of -170 becomes
        /// 190, giving distance 65.
        /// </summary>
        private IEnumerable<clsMapItem> GetAusotsOrderedNavItems(IEnumerable<clsMapItem> items)
        {
            return items.OrderBy(i => Math.Abs(i.Position.Latitude - AusotsLatRef))
                    .ThenByDescending(i =>
                    {
                        // points with a negative longitude lie on the wrapped side of the earth
                        // and are normalised by adding 360 so they are consistent with the reference longitude
                        if (i.Position.Longitude < 0)
                            return Math.Abs(AusotsLonRef - (i.Position.Longitude + 360));
                        else
                            return Math.Abs(AusotsLonRef - i.Position.Longitude);
                    });
        }

        #endregion // Private Helper Methods

    }
}
