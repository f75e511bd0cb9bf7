/*
 * Builds map items from navigation database entities, and turns PACOTS track messages and stored
 * RAD and SRS entries into clsSRSData route sets for a departure, a destination and a flight
 * level. For PACOTS, the public entry point starts one task per track. Each task resolves the
 * track's identifiers into positioned points, expanding airways into their segment points, and
 * picks a start waypoint. It then resolves the connecting routes and converts the track. A track
 * is kept only if its overall course lies within 70 degrees either side of the
 * departure-to-destination course. Each task rewrites its own clsPACOTSData object in place, so
 * the caller's track objects change, and results meet in a ConcurrentBag whose order does not
 * follow the input list. RAD entries are filtered by flight level and by slash-delimited airport
 * and FIR lists; SRS entries are filtered, have their route items loaded in one call, and are
 * converted in parallel.
 */
using SelnoTix.Legacy.MapItems;
using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.NavigationDatabase.Route;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;

namespace SelnoTix.NavigationDataManager
{
    public partial class NavigationDataHelper
    {
		/// <summary>
		/// Builds the item exactly as for an en-route NDB, then flags it as terminal on the
		/// returned object.
		/// </summary>
		clsMapItem GetTerminalNDBNavaidItem(ENDBNavaid ndbNavaid)
		{
			var retval = GetNDBNavaidItem(ndbNavaid);
			retval.IsTerminal = true;
			return retval;
		}

		private clsMapItem GetUserDefinedWaypointItem(EUserWaypoint userWaypoint)
		{
			// A missing waypoint yields no item; otherwise only the identifier and a new position
			// built from its latitude and longitude are passed on.
			if (userWaypoint == null) return null;

			return CreateUserDefinedWaypoint(userWaypoint.Identifier, new clsPosition(userWaypoint.Position.Latitude, userWaypoint.Position.Longitude));
		}

		/// <summary>
		/// Builds a type "A" nav item with a fixed navigation indicator "0", frequency class "0"
		/// and usage code 1. Magnetic variation is rounded to the nearest whole degree with
		/// Math.Round's default to-even rule, so 3.6 gives 4 and 2.5 gives 2.
		/// </summary>
		private clsMapItem GetWaypointItem(EWaypoint waypoint)
		{
			var navigationIndicator = "0";
			var frequencyClass = "0";
			var airwaysList = GetAirwaysFromPointId(waypoint.PointId);
			var magneticVariation = (int)Math.Round(waypoint.MagneticVariation, 0);
			var usageCodeForPoint = 1;

			double freq = 0;
			// TryParse sets freq to 0 when Frequency is null, empty or not a number, so such
			// points get frequency 0 rather than an exception.
			double.TryParse(waypoint.Frequency, out freq);

			return MapItems.GetNavItem("A", waypoint.Identifier, waypoint.Position.Latitude, waypoint.Position.Longitude,
                waypoint.ICAO, waypoint.Name, airwaysList, freq, magneticVariation, waypoint.PointId, waypoint.FIR,
                navigationIndicator, frequencyClass, usageCodeForPoint);
		}

		/// <summary>
		/// Same construction as GetWaypointItem; only the IsTerminal flag on the result differs.
		/// </summary>
		clsMapItem GetTerminalPointItem(ETerminalPoint terminalpoint)
		{
			var navigationIndicator = "0";
			var frequencyClass = "0";
			var airwaysList = GetAirwaysFromPointId(terminalpoint.PointId);
			var magneticVariation = (int)Math.Round(terminalpoint.MagneticVariation, 0);
			var usageCodeForPoint = 1;

			double freq = 0;
			double.TryParse(terminalpoint.Frequency, out freq);

			var retval = MapItems.GetNavItem("A", terminalpoint.Identifier, terminalpoint.Position.Latitude, terminalpoint.Position.Longitude,
                terminalpoint.ICAO, terminalpoint.Name, airwaysList, freq, magneticVariation, terminalpoint.PointId, terminalpoint.FIR,
                navigationIndicator, frequencyClass, usageCodeForPoint);

			retval.IsTerminal = true;
			return retval;
		}

		/// <summary>
		/// Null entries are skipped. A track is dropped when its resolution returns null or its
		/// course check fails.
		/// </summary>
		public List<clsSRSData> ProcessPACOTS(clsAPT ADEP, clsAPT DEST, List<clsPACOTSData> PACOTSList, int Flightlevel,
            bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
        {
            var retval = new ConcurrentBag<clsSRSData>();

            try
			{
				var tasks = new List<Task>();

				foreach (var pacots in PACOTSList)
				{
					if (pacots != null)
					{
                        // Since C# 5 the foreach variable is fresh on every iteration, so each
                        // task works on its own track object.
                        var task = Task.Run(() => {
                            var srsItem = ProcessPACOTS(ADEP, DEST, pacots, Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);

                            // The course check runs after resolution because it reads the
                            // rewritten PACOTSPoints and their positions.
                            if (srsItem != null && IsPACOTSTrackOk(ADEP, DEST, pacots))
                                retval.Add(srsItem);
                        });
                        tasks.Add(task);
                    }
				}

                // Blocks until every task has finished; an exception in any task arrives here as
                // an AggregateException and is wrapped below.
                Task.WaitAll(tasks.ToArray());

                return new List<clsSRSData>(retval);
            }
			catch (Exception e)
			{
				throw new Exception("PACOTSDataLoader - ProcessPACOTS", e);
			}
		}

		/// <summary>
		/// Runs the same steps as ProcessPACOTS, with the same course window from ADEP to DEST;
		/// only the message of the wrapping exception differs.
		/// </summary>
		public List<clsSRSData> ProcessOppositePACOTS(clsAPT ADEP, clsAPT DEST, List<clsPACOTSData> PACOTSList, int Flightlevel,
            bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
		{
			var retval = new ConcurrentBag<clsSRSData>();

			try
			{
				var tasks = new List<Task>();

				foreach (var pacots in PACOTSList)
				{
					if (pacots != null)
					{
						var task = Task.Run(() => {
							var srsItem = ProcessPACOTS(ADEP, DEST, pacots, Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);

							if (srsItem != null && IsPACOTSTrackOk(ADEP, DEST, pacots))
								retval.Add(srsItem);
						});
						tasks.Add(task);
					}
				}

				Task.WaitAll(tasks.ToArray());

				return new List<clsSRSData>(retval);
			}
			catch (Exception e)
			{
				throw new Exception("PACOTSDataLoader - ProcessOppositePACOTS", e);
			}
		}

		/// <summary>
		/// Rebuilds the track's point list, sets its start point, resolves its connecting routes
		/// and converts the result. The steps must run in that order, because each later step reads
		/// what the earlier ones wrote into pacots.
		/// </summary>
		private clsSRSData ProcessPACOTS(clsAPT adep, clsAPT dest, clsPACOTSData pacots, int Flightlevel, bool UseTacanRoutes,
            clsPosition OrigBLPos, clsPosition OrigTRPos)
		{
			clsPosition prevPos = null;

			try
			{
				var points = new List<clsPACOTSData.clsPACOTSPoint>();
				for (var i = 0; i <= pacots.PACOTSPoints.Count - 1; i++)
				{
                    clsPACOTSData.clsPACOTSPoint point = pacots.PACOTSPoints[i];

                    if (point != null)
                    {
                        var identifier = point.ID;
                        clsMapItem mapItem = null;

                        if (IsAirway(identifier))
                        {
                            // An airway is expanded only between two neighbours. An airway in the
                            // first or last place, or one that cannot be found, adds no points at
                            // all.
                            if (i > 0 & i < pacots.PACOTSPoints.Count - 1)
                            {
                                var mapItemB = FindAWYItem(identifier, Flightlevel, false);

                                if (mapItemB != null && mapItemB.Item != null)
                                {
                                    var airWay = (clsAirWay)mapItemB.Item;
                                    var startadding = false;

                                    // Collects the segments after the one matching the previous
                                    // identifier, up to and including the one matching the next
                                    // identifier. For segments X, A, C, D, B, E with neighbours A
                                    // and B this adds C, D and B. The neighbours are read from the
                                    // original list, not from the points resolved so far.
                                    foreach (var ats in airWay.AwySegments)
                                    {
                                        if (startadding)
                                        {
                                            var ppoint = new clsPACOTSData.clsPACOTSPoint(ats.NAVId, ats.PtId, ats.Position) { FIR = ats.FIR };
                                            points.Add(ppoint);
                                        }

                                        if (ats.PtId == pacots.PACOTSPoints[i - 1].ID)
                                            startadding = true;

                                        if (ats.PtId == pacots.PACOTSPoints[i + 1].ID)
                                            break;
                                    }
                                }

                            }
                        }
                        else
                        {
                            // Without a previous position there is no reference point, so among
                            // all items with this identifier the one with the largest absolute
                            // longitude is taken. Later points take the candidate closest to the
                            // last resolved position.
                            if (prevPos == null)
                            {
                                var mapItems = FindNavMapItemsFromNAV2(identifier);
                                if (mapItems.Any())
                                    mapItem = mapItems.OrderByDescending(item => Math.Abs(item.Position.Longitude)).FirstOrDefault();
                            }
                            else
                            {
                                mapItem = FindClosestNavMapItem(identifier, prevPos, false);
                            }

                            // An identifier not found in the database is tried as a coordinate
                            // string. If that also fails, prevPos keeps its old value and the
                            // point is given the previous point's position.
                            if (mapItem == null)
                            {
                                if (clsPosition.IsPosition(point.ID))
                                    prevPos = clsPosition.GetPositionFromString(point.ID);
                            }
                            else
                            {
                                prevPos = mapItem.Position;
                            }

                            if (prevPos != null) point.Position = prevPos;


                            points.Add(point);
                        }
                    }
					
				}
                // Replaces the caller's list on the shared track object; the original identifiers,
                // including airway names, are gone after this.
                pacots.PACOTSPoints = points;

                // Set the closest point for PACOTS as Starting point
                if (pacots.PACOTSPoints.Any())
                {
                    var scPoint = pacots.PACOTSPoints.First();
                    // A leading four-letter airport is removed so that the start point is searched
                    // for from the first en-route point.
                    if (scPoint.ID.Length == 4 && IsAirport(scPoint.ID))
                    {
                        pacots.PACOTSPoints.RemoveAt(0);
                        scPoint = pacots.PACOTSPoints.First();
                    }

                    pacots.StartPoint = FindClosestWaypoint(scPoint.ID, scPoint.Position, true);
                }

                ProcessPACOTSRoutes(adep, dest, pacots, Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);

                return GetSRSFromPACOTS(pacots);
			}
			catch (Exception e)
			{
				throw new Exception("PACOTSDataLoader - ProcessPACOTS", e);
			}
		}

		/// <summary>
		/// Only connecting routes are resolved: those starting where the track ends, ending where
		/// it starts, starting at the departure or ending at the destination. Other routes keep
		/// their points unchanged. The non-short-circuit | evaluates all four comparisons.
		/// </summary>
		private void ProcessPACOTSRoutes(clsAPT ADEP, clsAPT DEST, clsPACOTSData PACOTS, int Flightlevel, bool UseTacanRoutes,
            clsPosition OrigBLPos, clsPosition OrigTRPos)
		{
			try
			{
				for (var i = 0; i <= PACOTS.Rts.Count - 1; i++)
				{
					var rt = PACOTS.Rts[i];
					if (rt.FirstPoint().ID == PACOTS.LastPoint().ID | rt.LastPoint().ID == PACOTS.FirstPoint().ID | rt.FirstPoint().ID == ADEP.Id | rt.LastPoint().ID == DEST.Id)
					{
						var points = new List<clsPACOTSData.clsPACOTSPoint>();
						points = GetPointsFromPACOTSRt(ADEP, DEST, rt, Flightlevel, UseTacanRoutes, OrigBLPos, OrigTRPos);
						rt.PACOTSPoints = points;
					}
				}
			}
			catch (Exception e)
			{
				throw new Exception("PACOTSDataLoader - ProcessPACOTSRoutes", e);
			}
		}

		/// <summary>
		/// Resolves one route into positioned points. Airports are not emitted, "UPR" entries are
		/// skipped, airways are expanded, and a point with the same identifier as the last one
		/// added is not repeated.
		/// </summary>
		public List<clsPACOTSData.clsPACOTSPoint> GetPointsFromPACOTSRt(clsAPT ADEP, clsAPT DEST, clsPACOTSData RT, int Flightlevel,
            bool UseTacanRoutes, clsPosition OrigBLPos, clsPosition OrigTRPos)
		{
			clsPACOTSData.clsPACOTSPoint prevPOINT = null;
			var rtpoints = new List<clsPACOTSData.clsPACOTSPoint>();
			clsPosition prevPos = null;

			try
			{
				for (var i = 0; i <= RT.PACOTSPoints.Count - 1; i++)
				{
                    clsPACOTSData.clsPACOTSPoint pacotsPoint = RT.PACOTSPoints[i];
                    var pointID = pacotsPoint.ID.Trim();

                    // The airport is only remembered as the previous point, so that a following
                    // airway lookup will not use it as the start point.
                    if (IsAirport(pointID))
                    {
                        prevPOINT = pacotsPoint; ;
					}
					else
					{
						clsMapItem mapItem = null;

						// A lookup bounded by the previous and next identifiers is tried first. It
						// is skipped for an airway in the last place or next to an airport, and
						// falls back to a lookup by airway identifier and flight level alone.
						if (IsAirway(pointID))
						{
							if (prevPOINT != null && i < RT.PACOTSPoints.Count - 1)
							{
								var prevPointID = prevPOINT.ID;
                                // The Previous Point might be an airport. Don't use that as the "start" point
								if (!IsAirport(prevPointID))
								{
									var nextPointID = RT.PACOTSPoints[i + 1].ID;
                                    // The Next point might be an airport. Don't use that as the "end" point
                                    if (!IsAirport(nextPointID))
										mapItem = FindAWYItem(pacotsPoint.ID.Trim(), prevPointID, nextPointID, Flightlevel, UseTacanRoutes);
                                }
							}

							if (mapItem == null)
							{
								mapItem = FindAWYItem(pointID.Trim(), Flightlevel, UseTacanRoutes);
							}

							if (mapItem != null)
							{
								// Every segment of the found airway is added. If the list already
								// ends with A and the segments are A, B, C, only B and C are
								// appended. Airway points do not update prevPos, so the next fix
								// is resolved near the last non-airway position.
								foreach (var ats in ((clsAirWay)mapItem.Item).AwySegments)
								{
									var point = new clsPACOTSData.clsPACOTSPoint(ats.NAVId, ats.PtId, ats.Position) { FIR = ats.FIR };
									if (rtpoints.Count == 0 || rtpoints[rtpoints.Count - 1].ID != point.ID)
										rtpoints.Add(point);
								}
							}
						}
						else if (pacotsPoint.ID != "UPR")
						{
							var onlypoint = pacotsPoint.ID;
							if (prevPos == null)
							{
								var mapItems = FindNavMapItemsFromNAV2(onlypoint);
								if (mapItems.Any())
									mapItem = mapItems.OrderByDescending(item => Math.Abs(item.Position.Longitude)).FirstOrDefault();
							}
							else
							{
								mapItem = FindClosestNavMapItem(onlypoint, prevPos, false);
							}

							// The number stays 0 when the point is known only as a coordinate
							// string.
							int tmpnum = 0;
							if (mapItem == null)
							{
								if (clsPosition.IsPosition(pacotsPoint.ID))
									prevPos = clsPosition.GetPositionFromString(pacotsPoint.ID);
							}
							else
							{
								prevPos = mapItem.Position;
								tmpnum = mapItem.Number;
							}


							// An unresolved point is dropped only while no position has been found
							// yet; afterwards it is added with the previous position.
							if (prevPos != null)
							{
								if (rtpoints.Count == 0 || rtpoints[rtpoints.Count - 1].ID != pacotsPoint.ID)
								{
									var point = new clsPACOTSData.clsPACOTSPoint(tmpnum, pacotsPoint.ID, prevPos) { FIR = pacotsPoint.FIR };
									rtpoints.Add(point);
								}
							}
						}

						prevPOINT = pacotsPoint;
					}
				}

				return rtpoints;
			}
			catch (Exception e)
			{
				throw new Exception("NAVDataHelper - GetPointsFromPACOTSRt", e);
			}
		}

		/// <summary>
		/// Uses the first and last points that have a position. For example, a
		/// departure-to-destination course of 30 gives the bounds 320 and 100, which are passed to
		/// CourseBetweenMinMax. A track with no positioned point fails.
		/// </summary>
		private bool IsPACOTSTrackOk(clsAPT adep, clsAPT dest, clsPACOTSData pacots)
		{
			var minCourse = GetMinCourse(adep, dest);
			var maxCourse = GetMaxCourse(adep, dest);

			if (pacots.PACOTSPoints != null && pacots.PACOTSPoints.Any())
			{
				var firstPoint = pacots.PACOTSPoints.FirstOrDefault(p => p.Position != null);
                var lastPoint = pacots.PACOTSPoints.LastOrDefault(p => p.Position != null);

                if (firstPoint != null && lastPoint != null && firstPoint.Position.CourseBetweenMinMax(lastPoint.Position, minCourse, maxCourse))
				{
					return true;
				}
			}
			return false;
		}

		private double GetMinCourse(clsAPT adep, clsAPT dest)
		{
			var c1 = adep.Position.CourseTo(dest.Position);

			// For a course of 30 the result is -40, which becomes 320; for 100 it is 30.
			var retval = c1 - 70;
			if (retval < 0)
				retval += 360;

			return retval;
		}

		private double GetMaxCourse(clsAPT adep, clsAPT dest)
		{
			var c1 = adep.Position.CourseTo(dest.Position);

			var retval = c1 + 70;
			// For a course of 300 the result is 370, which becomes 10. Exactly 360 is left as 360,
			// because the test is strictly greater.
			if (retval > 360)
				retval -= 360;

			return retval;
		}

		public List<clsSRSData> GetRADSRSItems(clsAPT departureAirport, clsAPT destinationAirport, int flightlevel)
		{
			var retval = new List<clsSRSData>();
            // Where is lazy, so this predicate runs during the foreach below, once per RAD entry.
            var radSRSDataRows = NavRepo.RADDataElements.Where(radData =>
			{
				if (!IsFlightlevelWithinRADFlightlevelRange(flightlevel, radData)) return false;

				// An entry whose only-from list and exception list both match the departure is
				// rejected. A non-empty only-from list that does not match the departure rejects
				// the entry as well.
				if (CheckOnlyNot(radData.OnlyFrom_AptFIR, departureAirport) && CheckOnlyNot(radData.ExceptAptFIR_OnlyFrom, departureAirport)) return false;
				if (!string.IsNullOrEmpty(radData.OnlyFrom_AptFIR) && !CheckOnlyNot(radData.OnlyFrom_AptFIR, departureAirport)) return false;
				if (CheckOnlyNot(radData.OnlyTo_AptFIR, destinationAirport) && CheckOnlyNot(radData.ExceptAptFIR_OnlyTo, destinationAirport)) return false;
				if (!string.IsNullOrEmpty(radData.OnlyTo_AptFIR) && !CheckOnlyNot(radData.OnlyTo_AptFIR, destinationAirport)) return false;

				// A departure matched by the not-from list is rejected when an exception list
				// exists but does not name it.
				if (!string.IsNullOrEmpty(radData.NotFrom_AptFIR) && CheckOnlyNot(radData.NotFrom_AptFIR, departureAirport) && !string.IsNullOrEmpty(radData.ExceptAptFIR_NotFrom) && !CheckOnlyNot(radData.ExceptAptFIR_NotFrom, departureAirport)) return false;
				// A departure listed in the not-from list rejects the entry when there is no
				// exception list; with an exception list, the check above rejects it unless the
				// exception list names it.
				if (CheckOnlyNot(radData.NotFrom_AptFIR, departureAirport) && string.IsNullOrEmpty(radData.ExceptAptFIR_NotFrom)) return false;

				// The same pair of not-to checks, applied to the destination.
				if (!string.IsNullOrEmpty(radData.NotTo_AptFIR) && CheckOnlyNot(radData.NotTo_AptFIR, destinationAirport) && !string.IsNullOrEmpty(radData.ExceptAptFIR_NotTo) && !CheckOnlyNot(radData.ExceptAptFIR_NotTo, destinationAirport)) return false;
				if (CheckOnlyNot(radData.NotTo_AptFIR, destinationAirport) && string.IsNullOrEmpty(radData.ExceptAptFIR_NotTo)) return false;

                return true;
			});

            foreach (var radData in radSRSDataRows)
			{
                var clsSRSData = new clsSRSData
                {
                    Identifier = string.Format("{0}{1}", radData.Annex, radData.Nummer),
                    Source = SRSSource.RAD,
                    RADAnnex = radData.Annex,
                    Number = radData.Nummer
                };

                int flFromNum;
                // The flight level bounds get an "FL" prefix before conversion, and whatever the
                // out parameter holds is stored whether or not the conversion reports success.
                TryGetFlightlevelAsInteger("FL" + radData.FromFL, out flFromNum);
                clsSRSData.FromFl = flFromNum;
                int flToNum;
                TryGetFlightlevelAsInteger("FL" + radData.ToFL, out flToNum);
                clsSRSData.ToFl = flToNum;


                var points = new List<clsSRSData.clsSRSPoint>();
				// Route items are copied in their enumeration order, each keeping its own number.
				foreach (var srsRouteItem in radData.SRSRouteItems)
				{
					var clsSRSPoint = new clsSRSData.clsSRSPoint(srsRouteItem.Number, srsRouteItem.Point);
					points.Add(clsSRSPoint);
				}
				clsSRSData.SRSPoints = points;
				retval.Add(clsSRSData);
			}
            return retval;
		}

		/// <summary>
		/// Bounds are inclusive. An empty lower bound means 0 and an empty upper bound means 999,
		/// and any non-numeric bound excludes the entry. For example, FromFL "245" with an empty
		/// ToFL accepts flight level 300.
		/// </summary>
		private bool IsFlightlevelWithinRADFlightlevelRange(int flightlevel, ERADData radData)
		{
			if (radData == null)
				return false;

			int fromFL;
			if (string.IsNullOrEmpty(radData.FromFL))
				fromFL = 0;
			else if (!int.TryParse(radData.FromFL, out fromFL))
				return false;

			int toFL;
			if (string.IsNullOrEmpty(radData.ToFL))
				toFL = 999;
			else if (!int.TryParse(radData.ToFL, out toFL))
				return false;

			return (fromFL <= flightlevel && flightlevel <= toFL);
		}

		/// <summary>
		/// Matches "/ALL/", the exact Id or FIR, a slash-delimited Id or FIR, or slash-delimited
		/// three- and two-character prefixes; for Id "ABCD", the string "/AB/" matches. The Id must
		/// be at least three characters long, since its prefixes are taken without a length check.
		/// </summary>
		private bool CheckOnlyNot(string onlyNotAptFIRString, clsAPT airport)
		{
			if (onlyNotAptFIRString == "/ALL/")
				return true;

			if (onlyNotAptFIRString == airport.Id || onlyNotAptFIRString == airport.FIR ||
				onlyNotAptFIRString.Contains("/" + airport.Id + "/") || onlyNotAptFIRString.Contains("/" + airport.FIR + "/"))
				return true;

			if (onlyNotAptFIRString.Contains("/" + airport.Id.Substring(0, 3) + "/") ||
				(airport.FIR.Length >= 3 && onlyNotAptFIRString.Contains("/" + airport.FIR.Substring(0, 3) + "/")))
				return true;

			if (onlyNotAptFIRString.Contains("/" + airport.Id.Substring(0, 2) + "/") ||
				(airport.FIR.Length >= 2 && onlyNotAptFIRString.Contains("/" + airport.FIR.Substring(0, 2) + "/")))
				return true;

			return false;
		}

		public IEnumerable<ESIDSTAR> GetSTARsForAirport(string airportICAO)
		{
			return NavRepo.GetSTARListForAirport(airportICAO, null, "");
		}

		public IEnumerable<ESIDSTAR> GetArrPointsForAirport(string airportICAO)
		{
			return NavRepo.GetArrPointsForAirport(airportICAO);
		}

		/// <summary>
		/// Elements without route items are left out, and the result order is not that of the
		/// repository.
		/// </summary>
		public List<clsSRSData> GetSRSItems(clsAPT departureAirport, clsAPT destinationAirport, int flightlevel,
            bool shouldLoadAllDestRoutes = false)
		{
			var log = ASLogManager.Instance.GetLogger(typeof(NavigationDataHelper));
            var retval = new ConcurrentBag<clsSRSData>();

            log.Debug("Loading SRSMapItems");

            log.Debug("Loading SRSDataElements from database");

            // The start time is taken with DateTime.UtcNow, and the elapsed milliseconds are only
            // written to the debug log.
            var stopwatch = DateTime.UtcNow;

            // Filtering is completed into a dictionary first, so that the route items are loaded
            // only for the matching elements.
            var srsDataElementsDict = NavRepo.SRSDataElements
                .Where(s => DoesSRSTypeMatch(s.Value, departureAirport, destinationAirport, shouldLoadAllDestRoutes)
                            && IsFlightlevelWithinSRSFlightlevelRange(flightlevel, s.Value))
                .ToDictionary(item => item.Key, item => item.Value);

			var totalElapsed = DateTime.UtcNow.Subtract(stopwatch);

            log.Debug("Finished loading SRSDataElements. Time used: " + totalElapsed.TotalMilliseconds);
            log.Debug("Loading SRSRouteItems for SRSDataElements");

            var stopwatch2 = DateTime.UtcNow;

            NavRepo.LoadSRSRouteItems(srsDataElementsDict.Values);

            var totalElapsed2 = DateTime.UtcNow.Subtract(stopwatch2);

            log.Debug("Finished loading SRSRouteItems for SRSDataElements. Time used: " + totalElapsed2.TotalMilliseconds);

            // Conversions run concurrently, so the results are collected in the ConcurrentBag
            // rather than in a List.
            Parallel.ForEach(srsDataElementsDict.Values.Where(s => s.SRSRouteItems != null && s.SRSRouteItems.Any()), srsData =>
            {
                var newItem = ConvertSRSElement(srsData);
                retval.Add(newItem);
            });

            log.Debug("Finished loading SRSMapItems");

            return retval.ToList();
		}

	}
}
