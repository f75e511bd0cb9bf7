/*
 * Parses PACOTS message text into tracks, then resolves route items against navigation data for a
 * fixed date. ParsePacotsTracks passes the text to the utility PACOTS parser, which uses the
 * date-bound lookup service, and converts the result into PacotsTrack entities. UpdatePointInfo
 * then walks each track's main route and post-route routes. It replaces each item's Point with the
 * best match from the navigation data and caches candidate lists by identifier for the parser's
 * lifetime. The static methods format tracks for display, sorted by TrackOrder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.OceanicTrackParser.Converter;
using SelnoTix.Domain.OceanicTrackParser.Entities;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASStringUtility;
using SelnoTix.Utility.ATCRoute;
using SelnoTix.Utility.OceanicTrackParser.PACOTS;

using ASConfiguration;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.OceanicTrackParser.Parsers
{
    
    public class PacotsParser
    {
        private readonly DateTime m_DateTime;
        private readonly INavLookupService m_NavLookupService;
        private readonly NAVDataHelper m_NavDataHelperInstance;
        /// <summary>
        /// Candidate points per identifier, shared by all UpdatePointInfo calls on this instance;
        /// only non-empty lists are stored, so an identifier with no match is looked up again each
        /// time.
        /// </summary>
        private readonly Dictionary<string, List<IPoint>> m_NavPointCache;

        public PacotsParser(DateTime dateTime)
        {
            this.m_DateTime = dateTime;
            this.m_NavPointCache = new Dictionary<string, List<IPoint>>();
            this.m_NavLookupService = new NavLookupServiceLegacy(dateTime);
            // Picks the most recent valid installed NAV data set for the given date; the helper
            // built from it serves the waypoint lookups in UpdatePointInfo.
            var newestNavDataSet = EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(dateTime, false);
            this.m_NavDataHelperInstance = NAVDataHelper.Instance(newestNavDataSet);
        }

        public IEnumerable<PacotsTrack> ParsePacotsTracks( string fileContent)
        {
            var parser = new SelnoTix.Utility.OceanicTrackParser.PACOTS.PacotsParser(this.m_NavLookupService);
            var pacotsData = parser.ParsePacots(fileContent);
            var pacotsTracks = PacotsConverter.ConvertPacotsTracks(pacotsData);
            // ToList runs the conversion now, so callers get a built list rather than a deferred
            // sequence.
            return pacotsTracks.ToList();
        }

        public void UpdatePointInfo(List<PacotsTrack> pacotsTracks)
        {
            this.UpdatePointInfo(pacotsTracks, this.m_NavLookupService);
        }

        public static string GetPacotsMessagesAsString(List<PacotsTrack> pacotsTracks)
        {
            if (pacotsTracks == null || !pacotsTracks.Any())
            {
                return "No PACOTS Tracks available, possible due to an error parsing the tracks.";
            }

            
            // Tracks with equal TrackOrder keep their input order, since OrderBy is stable.
            var list = pacotsTracks.OrderBy(t => t.TrackOrder).Select(t => t.Body).ToList();
            var chunkList = new List<string>();
            for (var i = 0; i < list.Count(); i++)
            {
                chunkList.AddRange(list[i].SplitOnLength(120).ToList());
                chunkList.Add(Environment.NewLine);
            }

            // Chunks are joined with "¤", and that mark is then replaced by a newline, so each
            // chunk sits on its own line and the newline entry after each track leaves blank lines
            // between tracks; any "¤" already in a body also becomes a line break.
            return string.Join("¤", chunkList).Replace("¤", Environment.NewLine);
        }

        public static string GetPacotsValidationErrorsString(List<PacotsTrack> pacotsTracks)
        {
            if (pacotsTracks == null || !pacotsTracks.Any())
            {
                return string.Empty;
            }

            // Null tracks are skipped before sorting; each invalid track gives one line of its
            // identifier name followed by its validation text, and an all-valid list yields an
            // empty string.
            var list = pacotsTracks.Where(t => t != null).OrderBy(t => t.TrackOrder).ToList();

            return string.Join(Environment.NewLine,
                list.Where(t => !t.IsValid).Select(t => t.Identifier.Name + " " + t.ValidationText).ToList());
        }

        private void UpdatePointInfo(List<PacotsTrack> pacotsTracks, INavLookupService navLookupService)
        {
            if (pacotsTracks == null || !pacotsTracks.Any() || navLookupService == null)
            {
                return;
            }


            foreach (var pacotsTrack in pacotsTracks)
            {
                this.UpdatePointInfo(pacotsTrack, navLookupService);
            }
        }

        /// <summary>
        /// Resolves the main route first; if it is missing or empty, the post-route routes are not
        /// visited either.
        /// </summary>
        private void UpdatePointInfo(PacotsTrack pacotsTrack, INavLookupService navLookupService)
        {
            if (pacotsTrack == null || pacotsTrack.Route == null || pacotsTrack.Route.RouteItems == null || !pacotsTrack.Route.RouteItems.Any() || navLookupService == null)
            {
                return;
            }
            this.UpdatePointInfo(pacotsTrack.Route.RouteItems, navLookupService);

            if (pacotsTrack.PostRouteInfo == null || pacotsTrack.PostRouteInfo.Routes == null || !pacotsTrack.PostRouteInfo.Routes.Any())
            {
                return;
            }

            foreach (var route in pacotsTrack.PostRouteInfo.Routes)
            {
                if (route.RouteItems != null && route.RouteItems.Any())
                {
                    this.UpdatePointInfo(route.RouteItems, navLookupService);
                }
            }
        }

        /// <summary>
        /// Candidates come from the cache or from waypoints matching the identifier; failing that,
        /// an identifier that parses as a position is matched against pseudo-named waypoints at the
        /// same coordinates. Items with no candidate keep their current Point.
        /// </summary>
        private void UpdatePointInfo(List<PacotsRouteItem> pacotsRouteItems, INavLookupService navLookupService)
        {

            if (pacotsRouteItems == null || !pacotsRouteItems.Any() || navLookupService == null)
            {
                return;
            }
            
            foreach (var pacotsRouteItem in pacotsRouteItems)
            {
                if (pacotsRouteItem == null)
                {
                    continue;
                }

                // start and elapsedSpan time only the lookup, for the debug log below; a cache hit
                // measures near zero.
                var start = DateTime.UtcNow;
                List<IPoint> navPointsList;
                // Identifier and Position are read from the item's current Point, so the
                // replacement is chosen by the old point's name and location.
                if (this.m_NavPointCache.ContainsKey(pacotsRouteItem.Identifier))
                {
                    navPointsList = this.m_NavPointCache[pacotsRouteItem.Identifier];
                }
                else
                {
                    navPointsList =  this.m_NavDataHelperInstance.GetAllWaypointsByIdentifier(pacotsRouteItem.Identifier, true, false, (IUser)null).ToList();
                }
                
                var elapsedSpan = new TimeSpan(DateTime.UtcNow.Subtract(start).Ticks);

                if (navPointsList == null || !navPointsList.Any())
                {
                    if (clsPosition.IsPosition(pacotsRouteItem.Identifier))
                    {
                        start = DateTime.UtcNow;
                        navPointsList = this.m_NavDataHelperInstance.GetAllPseudoNamedWaypoints().Where(w => this.PositionIsMatch(w.Position, pacotsRouteItem.Position)).ToList();
                        elapsedSpan = new TimeSpan(DateTime.UtcNow.Subtract(start).Ticks);
                    }

                    if (navPointsList == null || !navPointsList.Any()) {
                        continue;
                    }
                }
                // Results from both the database search and the position fallback are cached under
                // the item's identifier, so a later item with the same identifier skips the
                // position search.
                if (!this.m_NavPointCache.ContainsKey(pacotsRouteItem.Identifier))
                {
                    this.m_NavPointCache.Add(pacotsRouteItem.Identifier, navPointsList);
                }
                

                ASLogManager.Instance.GetLogger(typeof(PacotsParser)).DebugFormat("Time spent loading NavPointsList for Identifier: {0}: {1}", pacotsRouteItem.Identifier, elapsedSpan.TotalMilliseconds);
                IPoint point = null;

                // Several waypoints can share an identifier, and the one nearest the item's
                // position wins; for candidates 5 and 800 units away, the first is chosen. Ties
                // keep list order.
                if (navPointsList.Count() == 1)
                {
                    point = navPointsList.First();
                }
                else
                {
                    point = navPointsList.OrderBy(n => this.CalculateDistance(pacotsRouteItem.Position, n.Position)).First();
                }

                pacotsRouteItem.Point = point;
            }
        }

        /// <summary>
        /// Equality is decided by clsPosition.Equals on positions built from latitude and
        /// longitude, not by comparing the coordinate objects directly.
        /// </summary>
        private bool PositionIsMatch(ISphericalCoordinate position1, ISphericalCoordinate position2)
        {
            var clsPosition1 = new clsPosition(position1.Latitude, position1.Longitude);
            var clsPosition2 = new clsPosition(position2.Latitude, position2.Longitude);
            return clsPosition1.Equals(clsPosition2);
        }

        /// <summary>
        /// Both coordinates are cast to ICoordinate for CalcDistanceTo; the value only ranks
        /// candidates, so its unit does not matter here.
        /// </summary>
        private double CalculateDistance(ISphericalCoordinate fromPosition, ISphericalCoordinate toPosition)
        {
            return ((ICoordinate)fromPosition).CalcDistanceTo((ICoordinate)toPosition, false);
        }
    }
}
