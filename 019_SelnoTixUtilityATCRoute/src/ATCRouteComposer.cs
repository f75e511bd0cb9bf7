/*
 * Turns a list of route points into a space-separated ATC route string in one of two ways. The
 * first ComposeATC walks ATCRoutePoint items once, writing direct points and airway entries with
 * speed/level suffix, flight rule, stay info and connection. The second works on clones:
 * CompressRoute drops points with unrecognised names that add nothing, finds the climb end from
 * each route end, builds speed/level reports, then thins airway points and moves reports onto the
 * kept clones, which ComposeATC writes out. The caller's points are never changed.
 */
using SelnoTix.Geography.Calculations;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace SelnoTix.Utility.ATCRoute
{
	public class ATCRouteComposer
	{
		/// <summary>
		/// Rule assumed before any point states one, so a first IFR point does not count as a rule
		/// change.
		/// </summary>
		private const string DEFAULT_FLIGHT_RULE = "IFR";

		// this method leaves out CRN info, as well as alternative routes ("|" sign)
		public string ComposeATC(List<ATCRoutePoint> points)
		{
			// A null list throws here; an empty one gives an empty string.
			if (points.Count() == 0)
			{
				return string.Empty;
			}

			bool areWithAirway = false;
			List<string> atclist = new List<string>();
			var prevFL = "";
			// add first items
			if (points[0].Speed != "") // STARTUP point can enter climb and fl point
			{
				// The first point's identifier is never written; only its speed/level block,
				// without the leading slash, opens the string, e.g. Speed N0450 and FL F350 give
				// N0450F350.
				prevFL = ComposerGetSpeedFLBlock(points[0]);
				if (prevFL != "")
				{
					atclist.Add(prevFL.Substring(1));  // remove leading / in this case
				}
			}
			// A first connection other than DCT names the airway the route leaves on, so the loop
			// can tell whether the next point continues it.
			if (points[0].Connection != "DCT" && points[0].Connection != "")
			{
				areWithAirway = true;
				atclist.Add(points[0].Connection);
			}

			// Only points strictly between the first and last are visited, so the last point adds
			// nothing to the string.
			for (int i = 1; i < points.Count() - 1; i++)
			{
				var routePoint = points[i];
				// On a direct leg the identifier gets its speed/level block only when the block is
				// non-empty and differs from the last one written.
				if (routePoint.Connection == "DCT")
				{
					areWithAirway = false;
					string tempPointName = routePoint.Identifier;
					bool isdct = true;

					var tmpSpeedFL = ComposerGetSpeedFLBlock(routePoint);
					if (tmpSpeedFL != "" && tmpSpeedFL != prevFL)
					{
						prevFL = tmpSpeedFL;
						tempPointName += tmpSpeedFL;
					}

					atclist.Add(tempPointName);
					if (routePoint.FlightRule != "")
					{
						if (routePoint.FlightRule == "VFR")
						{
							// When the block already ends in VFR (speed with VFR and no level),
							// the rule is not written twice.
							if (!tempPointName.Contains("VFR"))
							{
								atclist.Add("VFR");
							}
						}
						else
						{
							atclist.Add(routePoint.FlightRule);
						}
					}
					// Stay info takes the place of the DCT token, so a point with a stay never
					// gets DCT after it.
					if (routePoint.StayInfo != "")
					{
						atclist.Add(routePoint.StayInfo);
						isdct = false;
					}
					if (isdct)
					{
						atclist.Add("DCT");
					}
				}
				else if (!areWithAirway || routePoint.Connection != points[i - 1].Connection)
				{
					// Reached when an airway starts or changes; points continuing the previous
					// point's airway are skipped entirely, so only each airway's entry point
					// appears, followed by the airway name.
					areWithAirway = true;
					string tempPointName = routePoint.Identifier;

					var tmpSpeedFL = ComposerGetSpeedFLBlock(routePoint);
					// Unlike the DCT branch, an empty block also replaces prevFL, so after a point
					// with no speed or level the next equal block is written again.
					if (tmpSpeedFL != prevFL)
					{
						prevFL = tmpSpeedFL;
						tempPointName += tmpSpeedFL;
					}

					atclist.Add(tempPointName);
					if (routePoint.FlightRule != "")
					{
						if (routePoint.FlightRule == "VFR")
						{
							if (!tempPointName.Contains("VFR"))
							{
								atclist.Add("VFR");
							}
						}
						else
						{
							atclist.Add(routePoint.FlightRule);
						}
					}
					atclist.Add(routePoint.Connection);
				}
			}

			string result_str = "";
			foreach (string item in atclist)
			{
				result_str = result_str + item + " ";
			}
			// A non-empty list always leaves one trailing space, which is trimmed; an empty list
			// returns an empty string.
			if (result_str.Length == 0)
			{
				return result_str;
			}
			return result_str.Remove(result_str.Length - 1);
		}

		/// <summary>
		/// Builds the suffix with a leading slash: speed and FL give /N0450F350, speed with VFR and
		/// no FL gives /N0120VFR, FL alone gives /F350, and speed alone under any other rule gives
		/// an empty string.
		/// </summary>
		private string ComposerGetSpeedFLBlock(ATCRoutePoint p)
		{
			var tmpSpeedFL = "";
			if (p.Speed != "")
			{
				if (p.FL != "")
				{
					tmpSpeedFL = "/" + p.Speed + p.FL;
				}
				else if (p.FlightRule == "VFR")
				{
					tmpSpeedFL = "/" + p.Speed + p.FlightRule;
				}
			}
			else if (p.FL != "")
			{
				tmpSpeedFL = "/" + p.FL;
			}

			return tmpSpeedFL;
		}

		/// <summary>
		/// Matches one to five letters, optionally followed by six digits, ignoring case.
		/// </summary>
		private static readonly Regex rexNiceDesignator = new Regex(@"^[A-Z]{1,5}(\d{6})?$",
			RegexOptions.Compiled | RegexOptions.IgnoreCase);
		/// <summary>
		/// Matches two, four or six digits then N or S, then three, five or seven digits then E or
		/// W, e.g. 52N013E or 5230N01320E.
		/// </summary>
		private static readonly Regex rexCoordPoint = new Regex(@"^(\d{2}|\d{4}|\d{6})[NS](\d{3}|\d{5}|\d{7})[EW]$",
			RegexOptions.Compiled | RegexOptions.IgnoreCase);

		/// <summary>
		/// skipFirst and skipLast drop only the identifier of the first or last compressed point;
		/// that point's flight rule and connection tokens are still written.
		/// </summary>
		public string ComposeATC(IList<IATCComposerRoutePoint> points, bool skipFirst, bool skipLast)
		{
			if (null == points || points.Count == 0)
			{
				return string.Empty;
			}

			var result = CompressRoute(points);
			// Fewer than two points after compression leave nothing to write.
			if (result.Points.Count < 2)
			{
				return string.Empty;
			}

			var atcRoutePoints = new List<string>();

			ReportDetails mainToCCruisingReport = null;
			ReportDetails mainToDCruisingReport = null;

			// The first report, the level and speed at the end of the climb, opens the string on
			// its own. The last report is kept only when it applies to the final point, so the
			// loop leaves it out; with a single report both names refer to the same object.
			if (result.ReportedChanges.Count > 0)
			{
				mainToCCruisingReport = result.ReportedChanges.First();
				mainToDCruisingReport = result.ReportedChanges.Last();
				if (mainToDCruisingReport.ReportingForPoint != result.Points.Last())
				{
					mainToDCruisingReport = null;
				}
				atcRoutePoints.Add(mainToCCruisingReport.Report);
			}

			var firstPointIdx = 0;
			var lastPointIdx = result.Points.Count - 1;
			var prevFlightRule = DEFAULT_FLIGHT_RULE;
			for (int i = firstPointIdx; i <= lastPointIdx; i++)
			{
				var point = result.Points[i];
				if (!skipFirst || i > firstPointIdx)
				{
					if (!skipLast || i < lastPointIdx)
					{
						var routeSegment = point.Identifier;
						// Any other report placed on this point is appended after a slash, e.g.
						// ABC/N0450F350; the latest report placed on the point wins.
						var report = GetReportDetailsOnPoint(result.ReportedChanges, point);
						if (report != null && report != mainToCCruisingReport && report != mainToDCruisingReport)
						{
							routeSegment += "/" + report.Report;
						}
						atcRoutePoints.Add(routeSegment);
					}
				}
				if (!string.IsNullOrEmpty(point.FlightRule))
				{
					if (prevFlightRule != point.FlightRule)
					{
						// A rule change is written only once the list holds more than one token
						// (with skipFirst) or more than two, so a rule set at the very start gives
						// no token, yet prevFlightRule still follows it.
						var expectedAtMinCount = skipFirst ? 1 : 2;
						if (atcRoutePoints.Count > expectedAtMinCount)
						{
							atcRoutePoints.Add(point.FlightRule);
						}
					}
					prevFlightRule = point.FlightRule;
				}
				// Stay info replaces the connection token after the point.
				if (!string.IsNullOrEmpty(point.StayInfo))
				{
					atcRoutePoints.Add(point.StayInfo);
				}
				else if (!string.IsNullOrEmpty(point.ConnectionToNext))
				{
					atcRoutePoints.Add(point.ConnectionToNext);
				}
			}
			return string.Join(" ", atcRoutePoints);
		}


		private CompressedRoute CompressRoute(IList<IATCComposerRoutePoint> points)
		{
			var result = new CompressedRoute
			{
				Points = new List<IATCComposerRoutePoint>(),
				ReportedChanges = new List<ReportDetails>()
			};

			// With fewer than two points the result stays empty, which ComposeATC turns into an
			// empty string.
			if (null == points || points.Count < 2)
			{
				return result;
			}

			var allNicePoints = RemoveUnpublishedPoints(points);

			// The climb end is searched from the start and the top of descent over a reversed
			// copy; IndexOf gives -1 when a search returns null.
			var mainToCCruisingPoint = FindCruisingOrFlightRuleChange(allNicePoints);

			var cruisingFromOppositeEndPoint = FindCruisingOrFlightRuleChange(allNicePoints.Reverse().ToList());

			var mainToCCruisingIdx = allNicePoints.IndexOf(mainToCCruisingPoint);
			var mainToDCruisingIdx = allNicePoints.IndexOf(cruisingFromOppositeEndPoint);

			var pointReports = ProcessInitialReports(allNicePoints, mainToCCruisingIdx, mainToDCruisingIdx);

			CompressRouteItems(result, allNicePoints, pointReports);

			return result;
		}

		/// <summary>
		/// Keeps the first point and each later point whose name matches a pattern, that does not
		/// continue the previous point's airway, or that carries a stay or rule change; kept points
		/// are clones. The airway test uses the original previous point, even when that point was
		/// dropped.
		/// </summary>
		private IList<IATCComposerRoutePoint> RemoveUnpublishedPoints(IList<IATCComposerRoutePoint> points)
		{
			List<IATCComposerRoutePoint> niceLeg = new List<IATCComposerRoutePoint> { ClonePoint(points[0]) };
			var prevFlightRule = points[0].FlightRule;

			for (int i = 1; i <= points.Count - 1; i++)
			{
				var prevPoint = points[i - 1];
				var currPoint = points[i];

				bool isNiceName = this.IsNicePoint(currPoint.Identifier);
				bool areSameAirways = this.AreSameAirways(prevPoint.ConnectionToNext, currPoint.ConnectionToNext);
				// prevFlightRule follows only kept points, so a rule change is measured against
				// the last kept rule.
				bool hasMetaData = MetaDataAvailable(prevFlightRule, currPoint);

				if (isNiceName || !areSameAirways || hasMetaData)
				{
					if (!string.IsNullOrEmpty(currPoint.FlightRule))
					{
						prevFlightRule = currPoint.FlightRule;
					}
					niceLeg.Add(ClonePoint(currPoint));
				}
			}

			return niceLeg;
		}

		/// <summary>
		/// Lists reports, each placed at one point and applying to another: one for the climb end,
		/// then at stays and rule changes, at level-offs and climb/descent reversals, at stable
		/// speed changes in cruise, and a closing one for the top of descent. prevReportIdx is
		/// where the next level or speed report is placed, and prevAltSpdReport stops equal reports
		/// from repeating.
		/// </summary>
		private List<ReportDetails> ProcessInitialReports(IList<IATCComposerRoutePoint> allNicePoints, int mainToCCruisingIdx, int mainToDCruisingIdx)
		{
			var reportDetails = new List<ReportDetails>();

			// 1. Detect c'/startup_end cruising, report
			var prevReportIdx = 0;
			var prevAltSpdReport = string.Empty;
			var prevSpeedKts = (short)0;
			var prevFlightRule = DEFAULT_FLIGHT_RULE;
			if (allNicePoints.Count > 0 && mainToCCruisingIdx >= 0)
			{
				var mainToCCruisingPoint = allNicePoints[mainToCCruisingIdx];

				var startupInitialSpeed = ComposeSpeedAltitudeBlock(mainToCCruisingPoint);
				// When the climb ends at the first point and the second point switches to VFR, the
				// start report uses that second point's speed and altitude instead of a VFR token.
				if (mainToCCruisingIdx == 0
					&& mainToCCruisingIdx + 1 <= mainToDCruisingIdx
					&& allNicePoints[mainToCCruisingIdx + 1].FlightRule == "VFR"
					&& mainToCCruisingPoint.FlightRule != allNicePoints[mainToCCruisingIdx + 1].FlightRule)
				{
					startupInitialSpeed = this.ComposeSpeedAltitudeBlock(allNicePoints[mainToCCruisingIdx + 1], true);
				}
				if (!string.IsNullOrEmpty(startupInitialSpeed))
				{
					prevAltSpdReport = startupInitialSpeed;
					// The initial report sits on the first point; later placement starts at index
					// 1 at least, because the loop needs a previous point.
					reportDetails = AddReport(reportDetails, allNicePoints[prevReportIdx], mainToCCruisingPoint, prevAltSpdReport);
					prevReportIdx = Math.Max(1, mainToCCruisingIdx);
					prevSpeedKts = ATCUtils.SpeedToKnots(mainToCCruisingPoint.Speed, mainToCCruisingPoint.Altitude);
					if (!string.IsNullOrEmpty(mainToCCruisingPoint.FlightRule))
					{
						prevFlightRule = mainToCCruisingPoint.FlightRule;
					}
				}
			}

			// Covers each point with both a previous and a next point, starting at the climb end,
			// or at 1 when none was found.
			for (int i = Math.Max(1, mainToCCruisingIdx); i < allNicePoints.Count - 1; i++)
			{
				var prevPoint = allNicePoints[i - 1];
				var currPoint = allNicePoints[i];
				var nextPoint = allNicePoints[i + 1];

				var prevFL = ATCUtils.AltitudeToFL(prevPoint.Altitude);
				var currFL = ATCUtils.AltitudeToFL(currPoint.Altitude);
				var nextFL = ATCUtils.AltitudeToFL(nextPoint.Altitude);

				var currSpeedKts = ATCUtils.SpeedToKnots(currPoint.Speed, currPoint.Altitude);
				var nextSpeedKts = ATCUtils.SpeedToKnots(nextPoint.Speed, nextPoint.Altitude);

				// report on stay or flight rule change
				if (this.MetaDataAvailable(prevFlightRule, currPoint))
				{
					var currAltSpdReport = this.ComposeSpeedAltitudeBlock(currPoint);
					if (!string.IsNullOrEmpty(currAltSpdReport) && currAltSpdReport != prevAltSpdReport)
					{
						prevAltSpdReport = currAltSpdReport;
						reportDetails = AddReport(reportDetails, allNicePoints[i], currPoint, prevAltSpdReport);
						// After a switch to VFR the next level report is placed one point further
						// on.
						if (currPoint.FlightRule == "VFR")
						{
							prevReportIdx = i + 1;
						}
						else
						{
							prevReportIdx = i;
						}
						prevSpeedKts = currSpeedKts;
					}
					if (!string.IsNullOrEmpty(currPoint.FlightRule))
					{
						prevFlightRule = currPoint.FlightRule;
					}
				}
				else if (this.IsCruisingAfterClimbDescent(prevFL, currFL, nextFL) || this.IsClimbDescentSwitch(prevFL, currFL, nextFL))
				{
					// Level-off or reversal, e.g. levels 100, 200, 200 (reaching cruise) or 100,
					// 200, 150 (climb turning to descent); the report is placed at the last
					// placement point and applies here.
					var currAltSpdReport = this.ComposeSpeedAltitudeBlock(currPoint);
					if (!string.IsNullOrEmpty(currAltSpdReport) && currAltSpdReport != prevAltSpdReport)
					{
						prevAltSpdReport = currAltSpdReport;
						reportDetails = AddReport(reportDetails, allNicePoints[prevReportIdx], currPoint, prevAltSpdReport);
						prevReportIdx = i;
						prevSpeedKts = currSpeedKts;
					}
				}
				else
				{
					// not FR or Alt change, but allow speed changes
					if (prevFL == currFL)
					{
						// In level flight the placement point moves along, so a later report
						// starts at the last point already at this level.
						prevReportIdx = i;
					}

					// Speed reports are made only between the climb end and the top of descent,
					// and only when speed moved at least 5% since the last report and stays within
					// 5% at the next point.
					if (i >= mainToCCruisingIdx && i < mainToDCruisingIdx)
					{
						if (SpeedSignificantlyChanged(prevSpeedKts, currSpeedKts) && (!SpeedSignificantlyChanged(currSpeedKts, nextSpeedKts)))
						{
							var speedAltitudeReport = this.ComposeSpeedAltitudeBlock(currPoint);
							if (!string.IsNullOrEmpty(speedAltitudeReport) && speedAltitudeReport != prevAltSpdReport)
							{
								prevAltSpdReport = speedAltitudeReport;
								reportDetails = AddReport(reportDetails, allNicePoints[prevReportIdx], currPoint, prevAltSpdReport);
								prevReportIdx = i;
								prevSpeedKts = nextSpeedKts;
							}
						}
					}
				}
			}

			// If the last placement point lies strictly inside the cruise, a closing report for
			// the top-of-descent point is added unless it equals the last one.
			if ((prevReportIdx > mainToCCruisingIdx) && (prevReportIdx < mainToDCruisingIdx))
			{
				var fromPoint = allNicePoints[prevReportIdx];
				var cruisingFromOppositeEnd = allNicePoints[mainToDCruisingIdx];
				var endReport = this.ComposeSpeedAltitudeBlock(cruisingFromOppositeEnd);
				if (!string.IsNullOrEmpty(endReport))
				{
					if (prevAltSpdReport != endReport)
					{
						reportDetails = AddReport(reportDetails, fromPoint, cruisingFromOppositeEnd, endReport);
					}
				}
			}

			return reportDetails;
		}

		/// <summary>
		/// Drops points that merely continue an airway with no stay, rule change or report, clones
		/// the rest again and moves reports onto the new clones. A report on a kept point is copied
		/// with no target and the clone is mapped to the old target; when that old target is
		/// reached, each pending copy gets its clone. Only the last report placed on a point is
		/// copied.
		/// </summary>
		private void CompressRouteItems(CompressedRoute result, IList<IATCComposerRoutePoint> uncompressedPoints, List<ReportDetails> pointReports)
		{
			var compressedPoints = new List<IATCComposerRoutePoint>();
			var newReports = new List<ReportDetails>();
			var oldToNewPointMap = new Dictionary<IATCComposerRoutePoint, IATCComposerRoutePoint>();
			var prevFlightRule = DEFAULT_FLIGHT_RULE;
			for (int j = 0; j <= uncompressedPoints.Count - 1; j++)
			{
				// specific report on same point can inject new points
				var currPoint = uncompressedPoints[j];
				IATCComposerRoutePoint prevPoint = null;
				if (j > 0)
				{
					prevPoint = uncompressedPoints[j - 1];
				}

				// check conditions of new, compressed point
				var reportOnPoint = this.GetReportDetailsOnPoint(pointReports, currPoint); // reporting at this point - override mapping
				var pointReport = this.GetReportDetailsForPoint(pointReports, currPoint); // reporing for this point - alter mapping

				if (j < uncompressedPoints.Count - 1) // last point is always declared
				{
					// The first point is never skipped here, because a null previous connection
					// never counts as the same airway.
					if (AreSameAirways(prevPoint?.ConnectionToNext, currPoint.ConnectionToNext) &&
						!MetaDataAvailable(prevFlightRule, currPoint) &&
						(reportOnPoint == null && pointReport == null))
					{
						continue; // not a node, skip adding this point
					}
				}

				if (!string.IsNullOrEmpty(currPoint.FlightRule))
				{
					prevFlightRule = currPoint.FlightRule;
				}

				// create another instance, so it does not affect original points
				var newCompressedPoint = ClonePoint(currPoint);
				compressedPoints.Add(newCompressedPoint);

				// use previous reporting for this better point, instead of a generated one
				if (reportOnPoint != null)
				{
					newReports = AddReport(newReports, newCompressedPoint, null, reportOnPoint.Report);
					oldToNewPointMap.Add(newCompressedPoint, reportOnPoint.ReportingForPoint);
				}
				// use reporting segments (s-e) for re-mapping points
				foreach (var pointMapping in oldToNewPointMap.Where(item => item.Value == currPoint))
				{
					foreach (var report in newReports.Where(item => item.ReportingPoint == pointMapping.Key && item.ReportingForPoint == null))
					{
						report.ReportingForPoint = newCompressedPoint;
					}
				}
			}
			result.Points = compressedPoints;
			result.ReportedChanges = newReports;
		}

		/// <summary>
		/// Appends to the given list and returns that same list, so callers' reassignment keeps one
		/// object.
		/// </summary>
		private List<ReportDetails> AddReport(List<ReportDetails> reportDetails, IATCComposerRoutePoint reportAtPoint, IATCComposerRoutePoint reportForPoint, string altitudeSpeedReport)
		{
			ReportDetails report;
			report = new ReportDetails()
			{
				ReportingPoint = reportAtPoint,
				ReportingForPoint = reportForPoint,
				Report = altitudeSpeedReport
			};
			reportDetails.Add(report);

			return reportDetails;
		}

		/// <summary>
		/// e.g. 400 to 420 kts counts (20 ≥ 20) but 400 to 419 does not; with a previous speed of 0
		/// every value counts.
		/// </summary>
		private bool SpeedSignificantlyChanged(short prevTAS, short currTAS)
		{
			// no test for lower diff of 5 kts 
			return Math.Abs(prevTAS - currTAS) >= (0.05 * prevTAS); // 5% more/less
		}

		/// <summary>
		/// e.g. levels 100, 200, 200 give true; 200, 200, 200 give false.
		/// </summary>
		private bool IsCruisingAfterClimbDescent(short prevFL, short currFL, short nextFL)
		{
			// same as from another point's cruising level, but was anything else before: either descend or climb
			return (currFL == nextFL) && (prevFL != currFL);
		}

		/// <summary>
		/// e.g. 100, 200, 150 give +1 and -1, so true; 100, 200, 200 give a zero product, so false;
		/// 100, 200, 300 keep the same sign, so false.
		/// </summary>
		private bool IsClimbDescentSwitch(short prevFL, short currFL, short nextFL)
		{
			// sign changed between -1|0|+1, but not like was climbing-descending || was descending-climbing
			var diffPrevCurr = Math.Sign(currFL - prevFL);
			var diffCurrNext = Math.Sign(nextFL - currFL);
			// not 0 and sign changed: prevents cruising slope is treated as a switch
			return (diffPrevCurr * diffCurrNext != 0) && (diffPrevCurr != diffCurrNext);
		}

		/// <summary>
		/// Used both to keep points during filtering and to force reports and flight rule tokens.
		/// </summary>
		private bool MetaDataAvailable(string previousFlightRule, IATCComposerRoutePoint currentPoint)
		{
			if (StayAvailable(currentPoint))
			{
				return true;
			}
			if (FlightRuleChanging(previousFlightRule, currentPoint))
			{
				return true;
			}
			return false;
		}

		private bool StayAvailable(IATCComposerRoutePoint currentPoint)
		{
			if (!string.IsNullOrEmpty(currentPoint.StayInfo)) // stay is for certain - ignore whatever FR it is
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// A point with no rule never counts as a change; any rule after an empty previous rule
		/// does.
		/// </summary>
		private bool FlightRuleChanging(string previousFlightRule, IATCComposerRoutePoint currentPoint)
		{
			if (!string.IsNullOrEmpty(currentPoint.FlightRule))
			{
				if (string.IsNullOrEmpty(previousFlightRule) || (previousFlightRule != currentPoint.FlightRule))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// e.g. UL607 and UL607 give true; DCT and DCT, or two empty values, give false.
		/// </summary>
		private bool AreSameAirways(string connectionId1, string connectionId2)
		{
			// if both direct, they are not same airways - same nodes are expected/assumed
			return (!string.IsNullOrEmpty(connectionId1)) && (connectionId1 == connectionId2) && (connectionId1 != "DCT");
		}

		/// <summary>
		/// Kept clones plus reports that refer to those clones by reference.
		/// </summary>
		private class CompressedRoute
		{
			public IList<IATCComposerRoutePoint> Points { get; set; }
			public IList<ReportDetails> ReportedChanges { get; set; }
		}
		/// <summary>
		/// Report text written after ReportingPoint in the route string and taking effect for
		/// ReportingForPoint; ToString shows both identifiers.
		/// </summary>
		private class ReportDetails
		{
			public IATCComposerRoutePoint ReportingPoint { get; set; }
			public IATCComposerRoutePoint ReportingForPoint { get; set; }
			public string Report { get; set; }
			public override string ToString()
			{
				return this.Report + ": on " + (this.ReportingPoint?.Identifier) + " for " + (this.ReportingForPoint?.Identifier);
			}
		}

		/// <summary>
		/// Returns the point before the first step where the next point changes rule or does not
		/// climb, e.g. levels 0, 50, 120, 350, 350 return the first 350 point; null when every step
		/// climbs with no rule change. The list must not be empty, and a missing altitude counts as
		/// level 0, ending the climb.
		/// </summary>
		private IATCComposerRoutePoint FindCruisingOrFlightRuleChange(IList<IATCComposerRoutePoint> points)
		{
			IATCComposerRoutePoint potentialStartupEnd = null;
			var prevFlightRule = string.IsNullOrEmpty(points[0].FlightRule) ? DEFAULT_FLIGHT_RULE : points[0].FlightRule;
			for (int i = 0; i < points.Count - 1; i++)
			{
				IATCComposerRoutePoint prevPoint = points[i];
				IATCComposerRoutePoint currPoint = points[i + 1];
				if (this.FlightRuleChanging(prevFlightRule, currPoint))
				{
					potentialStartupEnd = prevPoint;
					break;
				}
				if (ATCUtils.AltitudeToFL(currPoint.Altitude) <= ATCUtils.AltitudeToFL(prevPoint.Altitude))
				{
					potentialStartupEnd = prevPoint;
					break;
				}
				if (!string.IsNullOrEmpty(prevPoint.FlightRule))
				{
					prevFlightRule = prevPoint.FlightRule;
				}
			}
			return potentialStartupEnd;
		}

		/// <summary>
		/// Both lookups take the last match, so the latest report on or for a point wins; a null
		/// list gives null.
		/// </summary>
		private ReportDetails GetReportDetailsOnPoint(IList<ReportDetails> changes, IATCComposerRoutePoint point)
		{
			return (null == changes) ? null : changes.LastOrDefault(report => report.ReportingPoint == point);
		}

		private ReportDetails GetReportDetailsForPoint(IList<ReportDetails> changes, IATCComposerRoutePoint point)
		{
			return (null == changes) ? null : changes.LastOrDefault(report => report.ReportingForPoint == point);
		}

		/// <summary>
		/// Copies the six fields into a new point, so compression never changes the caller's points
		/// and reports can match kept points by reference.
		/// </summary>
		private IATCComposerRoutePoint ClonePoint(IATCComposerRoutePoint point)
		{
			return new ATCComposerRoutePoint
			{
				Identifier = point.Identifier,
				ConnectionToNext = point.ConnectionToNext,
				Altitude = point.Altitude,
				Speed = point.Speed,
				FlightRule = point.FlightRule,
				StayInfo = point.StayInfo
			};
		}

		/// <summary>
		/// A null identifier makes IsMatch throw.
		/// </summary>
		private bool IsNicePoint(string identifier)
		{
			return (rexNiceDesignator.IsMatch(identifier)) || (rexCoordPoint.IsMatch(identifier));
		}

		/// <summary>
		/// Speed with VFR gives e.g. N0120VFR unless ignoreVfrRule is set; speed with altitude
		/// gives N0450F350; altitude alone gives F350; speed with neither gives an empty string,
		/// which callers treat as no report.
		/// </summary>
		private string ComposeSpeedAltitudeBlock(IATCComposerRoutePoint point, bool ignoreVfrRule = false)
		{
			// not only "altitude and speed" report, but also flight rule transition report
			string speedAltitudeReport = string.Empty;
			if (!string.IsNullOrEmpty(point.Speed))
			{
				if (!ignoreVfrRule && point.FlightRule == "VFR")
				{
					speedAltitudeReport = point.Speed + point.FlightRule;
				}
				else if (!string.IsNullOrEmpty(point.Altitude))
				{
					speedAltitudeReport = point.Speed + point.Altitude;
				}
			}
			else if (!string.IsNullOrEmpty(point.Altitude))
			{
				speedAltitudeReport = point.Altitude ?? "";
			}
			return speedAltitudeReport;
		}
	}
}
