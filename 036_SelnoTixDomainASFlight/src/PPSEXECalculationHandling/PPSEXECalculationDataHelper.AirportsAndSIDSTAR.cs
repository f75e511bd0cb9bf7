/*
 * Turns flight-planning entities into the records an FLT file expects and copies them into an
 * FLTFile. GetFLTSIDSTARRouteData walks the SID, then the STAR, then the approach, and collects
 * identifiers, points and nautical-mile distances into one FLTSIDSTARRouteData. UpdateFLTFileSID,
 * UpdateFLTFileSTAR and UpdateFLTFileApproach then read that object. The approach update writes
 * the arrival fields only when no STAR identifier was set. Smaller helpers summarise airports and
 * ATC routes, join deselected AFTN codes, read airport lines from a shared CSV, check PDP
 * readiness and resolve ATC routes into waypoint lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.Route_entities;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.TalnoRex;
using SelnoTix.Utility.ASStringUtility;
using SelnoTix.Utility.ASUnits.Length;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
	public partial class PPSEXECalculationDataHelper : IPPSEXECalculationDataHelper
	{
		/// <summary>
		/// Returns null for a null airport. A missing position yields 0/0 coordinates, and the
		/// longest runway length is multiplied by 100, so 35 becomes 3500.
		/// </summary>
		private PPSFLTAirport GetFLTAirport(IAirport airport)
		{
			if (airport == null)
			{
				return null;
			}

			return new PPSFLTAirport
			{
				Identifier = airport.Identifier,
				IATACode = airport.Identifier == null || airport.IATA == null || string.IsNullOrEmpty(airport.IATA) ? string.Empty : airport.IATA,
				Name = airport.Identifier == null || string.IsNullOrEmpty(airport.Name) ? string.Empty : airport.Name,
				Latitude = airport.Position == null ? 0 : airport.Position.Latitude,
				Longitude = airport.Position == null ? 0 : airport.Position.Longitude,
				Variation = airport.MagneticVariation,
				Elevation = (double)airport.AirportElevation,
				LongestRwyLength = airport.LongestRunwayLength * 100.0
			};
		}

		private PPSFLTATCRoute GetFLTATCRoute(IEFlightRoute iRoute)
		{
			if (iRoute == null)
			{
				return null;
			}

			// The route is treated as an EFlightRoute whose destination part is an
			// EAirportRoutePart. The ICAO code is that destination airport's identifier, and a
			// missing route source is written as "N/A".
			var route = iRoute as EFlightRoute;

			return new PPSFLTATCRoute
			{
				ICAOCode = ((EAirportRoutePart)route.DestinationAirport).Airport.Identifier,
				RouteSource = route.RouteSource == null ? "N/A" : route.RouteSource.ShortName,
				ATCRoute = route.ATCRoute,
				FlightLevel = route.FlightLevel.ToString(),
				Distance = route.RouteDistance.In(new NauticalMile())
			};
		}

		/// <summary>
		/// Builds SID, STAR and approach data in that order. Later sections read fields set by
		/// earlier ones (ArrivalPointIdentifier, STARPoints). departureTime selects the navigation
		/// data used for waypoint lookup. Any exception is logged at debug level, and the partly
		/// filled object is still returned.
		/// </summary>
		private FLTSIDSTARRouteData GetFLTSIDSTARRouteData(EFlightRoute route, DateTime departureTime)
		{
			if (route == null)
			{
				return null;
			}

			// Sources default to None. They are replaced below only when the matching procedure
			// exists.
			var routeData = new FLTSIDSTARRouteData
			{
				ATCRoute = route.ATCRouteWithoutSIDSTAR,
				SidSource = route.SidSource != null ? route.SidSource.ProcedureType.ToString() : ProcedureSourceType.None.ToString(),
				StarSource = route.StarSource != null ? route.StarSource.ProcedureType.ToString() : ProcedureSourceType.None.ToString()
			};

			try
			{
				#region

				// SID
				if (route.SID != null)
				{
					string identifier = route.SID.Identifier;
					routeData.SIDIdentifier = identifier;
					routeData.DepartureRunway = route.SID.RunwayIdentifier;
					routeData.SidSource = route.SidSource.ProcedureType.ToString();

					if (route.SID is IMissedApproachWrapper)
					{
						routeData.DepartureProcedureType = FLTFile.DepType.MAP;
					}
					else
					{
						routeData.DepartureProcedureType = FLTFile.DepType.SID;
					}

					string trimmedAtcRoute = route.ATCRouteWithoutSID.Trim();
					// First token of the ATC route without the SID. For "ABC DCT XYZ" this is
					// "ABC"; a route with no space is used whole.
					var firstAtcRouteWaypointIdentifier = trimmedAtcRoute.Contains(" ")
						? trimmedAtcRoute.Substring(0, trimmedAtcRoute.IndexOf(" ", StringComparison.Ordinal)).Trim()
						: trimmedAtcRoute;

					// Departure point order: the SID's last point if the route starts with it;
					// otherwise the first route token if the SID path contains it or the SID ends
					// in a manual termination; otherwise the SID's last point, or null when there
					// is no path.
					if (route.SID.Path != null && route.SID.Path.Points.Any() && trimmedAtcRoute.StartsWith(route.SID.Path.LastPoint().Identifier))
					{
						routeData.DeparturePointIdentifier = route.SID.Path.LastPoint().Identifier;
					}
					else if (route.SID.Path != null && route.SID.Path.Points.Any(p => (p.Identifier == firstAtcRouteWaypointIdentifier)) || route.SID.IsLastPartManualTermination)
					{
						routeData.DeparturePointIdentifier = firstAtcRouteWaypointIdentifier;
					}
					else
					{
						routeData.DeparturePointIdentifier = route.SID.Path?.LastPoint().Identifier;
					}

					// Arguments are reversed by the format, giving runway.SID.point. For runway
					// "27", SID "ABC1A" and point "XYZ" the result is "27.ABC1A.XYZ".
					routeData.DepartureInfo = string.Format("{2}.{1}.{0}", routeData.DeparturePointIdentifier, identifier, route.SID.RunwayIdentifier);

					ASLength sidDistance = route.SID.Distance;

					if (route.SID.Path != null)
					{
						if (route.SID is IMissedApproachWrapper)
						{
							// The "-M" suffix for missed-approach SIDs appears only in each
							// point's ProcedureIdentifier, not in SIDIdentifier or DepartureInfo.
							identifier += "-M";
						}

						// Points are copied in path order up to and including the departure point,
						// and the distance becomes the intermediate distance to it. If no point
						// matches, every point and the full SID distance are kept.
						foreach (var p in route.SID.Path.Points)
						{
							var fpl = new FLTPoint
							{
								FIR = p.FIR,
								Latitude = p.Position.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture),
								Longitude = p.Position.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture),
								Identifier = p.Identifier.Length > 5 ? p.Identifier.Substring(0, 5) : p.Identifier,
								AltitudeType = p.AltitudeType,
								Altitude = p.Altitude,
								Altitude2 = p.Altitude2,
								ProcedureIdentifier = identifier
							};

							routeData.SIDPoints.Add(fpl);

							if (p.Identifier == routeData.DeparturePointIdentifier)
							{
								sidDistance = route.SID.GetIntermediateDistance(p);
								break;
							}
						}

						// Several waypoints can share the first route token's name. The one
						// nearest the SID end (or the airport, for an empty path) is chosen, and
						// the gap to it is added in nautical miles.
						List<IPoint> matchingPoints = NavigationDataManagerAccessor.Instance(departureTime, true).Repository.GetAllWaypointsByIdentifier(firstAtcRouteWaypointIdentifier, true).ToList();
						if (matchingPoints.Any())
						{
							if (route.SID.Path.Points.Any())
							{
								ESIDSTARPoint lastSIDPoint = route.SID.Path.Points.Last();
								// No gap is added when the SID already ends on the first route
								// waypoint. The gap is measured from the path's last point, not
								// from the chosen departure point.
								if (lastSIDPoint.Identifier != firstAtcRouteWaypointIdentifier)
								{
									IPoint closestMatchingPoint = matchingPoints.OrderBy(w => CalculateDistance(w.Position, lastSIDPoint.Position)).First();
									sidDistance = sidDistance + ASLength.Create(new NauticalMile(), CalculateDistance(lastSIDPoint.Position, closestMatchingPoint.Position));
								}
							}
							else
							{
								IPoint closestMatchingPoint = matchingPoints.OrderBy(w => CalculateDistance(w.Position, route.SID.Airport.Position)).First();
								sidDistance = sidDistance + ASLength.Create(new NauticalMile(), CalculateDistance(route.SID.Airport.Position, closestMatchingPoint.Position));
							}
						}

						// SIDDistance is set only when the SID has a path.
						routeData.SIDDistance = sidDistance.In(new NauticalMile());
					}
				}

				#endregion

				// Sums leg lengths of the STAR points kept below plus any STAR-to-approach gap. It
				// is used only when an approach exists, where it replaces STARDistance.
				double starDistanceCorrection = 0.0;
				// STAR
				if (route.STAR != null)
				{
					string identifier = route.STAR.Identifier;
					if (!string.IsNullOrEmpty(identifier))
					{
						// Only the stored identifier is cut to 7 characters; ArrivalInfo and point
						// ProcedureIdentifiers keep the full one.
						routeData.STARIdentifier = identifier.Length > 7 ? identifier.Substring(0, 7) : identifier;
					}

					routeData.DestinationRunway = route.STAR.RunwayIdentifier;
					routeData.StarSource = route.StarSource.ProcedureType.ToString();

					string trimmedAtcRoute = route.ATCRouteWithoutSTAR.Trim();
					// Arrival point mirrors the SID logic: the STAR's first point if the route
					// ends with it; else the last route token if the STAR path contains it; else
					// the STAR's first point.
					if (route.STAR.Path != null && trimmedAtcRoute.EndsWith(route.STAR.Path.FirstPoint().Identifier))
					{
						routeData.ArrivalPointIdentifier = route.STAR.Path.FirstPoint().Identifier;
					}
					else
					{
						// Takes the text after the last space, so "ABC DCT XYZ" gives "XYZ".
						var lastAtcRouteWaypoint = trimmedAtcRoute.Contains(" ")
							? trimmedAtcRoute.Substring(trimmedAtcRoute.LastIndexOf(" ", StringComparison.Ordinal)).Trim()
							: trimmedAtcRoute;
						if (route.STAR.Path != null && !string.IsNullOrEmpty(lastAtcRouteWaypoint) && route.STAR.Path.Points.Any(p => (p.Identifier == lastAtcRouteWaypoint)))
						{
							routeData.ArrivalPointIdentifier = lastAtcRouteWaypoint;
						}
						else
						{
							routeData.ArrivalPointIdentifier = route.STAR.Path?.FirstPoint().Identifier;
						}
					}

					// Format is point.STAR.runway, for example "XYZ.ABC1A.27".
					routeData.ArrivalInfo = string.Format("{0}.{1}.{2}", routeData.ArrivalPointIdentifier, identifier, route.STAR.RunwayIdentifier);

					ASLength starDistance = route.STAR.Distance;
					if (route.STAR.Path != null)
					{
						// Points are gathered from the first match of the arrival point to the end
						// of the path. The STAR distance becomes the intermediate distance at the
						// matching point.
						bool gatherPoints = false;
						ESIDSTARPoint previousPoint = null;
						foreach (var p in route.STAR.Path.Points)
						{
							if (p.Identifier == routeData.ArrivalPointIdentifier)
							{
								// On the first match the previous point is cleared, so the leg
								// leading into the arrival point is not added to the correction. A
								// later repeat match keeps it.
								previousPoint = gatherPoints ? previousPoint : null;
								gatherPoints = true;
								starDistance = route.STAR.GetIntermediateDistance(p);
							}

							if (gatherPoints)
							{
								var fpl = new FLTPoint
								{
									FIR = p.FIR,
									Latitude = p.Position.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture),
									Longitude = p.Position.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture),
									Identifier = p.Identifier.Length > 5 ? p.Identifier.Substring(0, 5) : p.Identifier,
									AltitudeType = p.AltitudeType,
									Altitude = p.Altitude,
									Altitude2 = p.Altitude2,
									ProcedureIdentifier = identifier
								};

								routeData.STARPoints.Add(fpl);

								if (previousPoint != null)
								{
									starDistanceCorrection += CalculateDistance(previousPoint.Position, p.Position);
								}
							}

							previousPoint = p;
						}

						// Without an approach, the STAR distance is extended by the direct gap
						// from the last STAR point to the destination airport.
						if (route.Approach == null)
						{
							starDistance = starDistance + ASLength.Create(new NauticalMile(), CalculateDistance(previousPoint.Position, ((EAirportRoutePart)route.DestinationAirport).Airport.Position));
						}
					}

					routeData.STARDistance = starDistance.In(new NauticalMile());
				}

				// Approach
				if (route.Approach != null)
				{
					string identifier = route.Approach.Identifier;
					if (!string.IsNullOrEmpty(identifier))
					{
						routeData.ApproachIdentifier = identifier.Length > 7 ? identifier.Substring(0, 7) : identifier;
					}

					// With no STAR, the approach supplies arrival point, arrival info and
					// destination runway by the same first-point, last-token, first-point rules.
					if (route.STAR == null)
					{
						string trimmedAtcRoute = route.ATCRouteWithoutSTAR.Trim();
						if (trimmedAtcRoute.EndsWith(route.Approach.Path.FirstPoint().Identifier))
						{
							routeData.ArrivalPointIdentifier = route.Approach.Path.FirstPoint().Identifier;
						}
						else
						{
							var lastAtcRouteWaypoint = trimmedAtcRoute.Contains(" ")
								? trimmedAtcRoute.Substring(trimmedAtcRoute.LastIndexOf(" ", StringComparison.Ordinal)).Trim()
								: trimmedAtcRoute;
							if (route.Approach.Path != null && !string.IsNullOrEmpty(lastAtcRouteWaypoint) && route.Approach.Path.Points.Any(p => (p.Identifier == lastAtcRouteWaypoint)))
							{
								routeData.ArrivalPointIdentifier = lastAtcRouteWaypoint;
							}
							else
							{
								routeData.ArrivalPointIdentifier = route.Approach.Path.FirstPoint().Identifier;
							}
						}

						routeData.ArrivalInfo = string.Format("{0}.{1}.{2}", routeData.ArrivalPointIdentifier, identifier, route.Approach.RunwayIdentifier);
						routeData.DestinationRunway = route.Approach.RunwayIdentifier;
					}

					ASLength approachDistance = route.Approach.Distance;
					if (route.Approach.Path != null)
					{
						routeData.ApproachPathIdentifier = route.Approach.Path.Identifier;
						// Every approach point is copied; unlike the STAR, nothing is skipped
						// before the arrival point.
						foreach (var p in route.Approach.Path.Points)
						{
							var fpl = new FLTPoint
							{
								FIR = p.FIR,
								Latitude = p.Position.Latitude.ToString(System.Globalization.CultureInfo.InvariantCulture),
								Longitude = p.Position.Longitude.ToString(System.Globalization.CultureInfo.InvariantCulture),
								Identifier = p.Identifier.Length > 5 ? p.Identifier.Substring(0, 5) : p.Identifier,
								AltitudeType = p.AltitudeType,
								Altitude = p.Altitude,
								Altitude2 = p.Altitude2,
								ProcedureIdentifier = identifier
							};

							routeData.ApproachPoints.Add(fpl);
						}

						string lastStarPointAdded = string.Empty;
						// Approach points are also appended to STARPoints, dropping the first one
						// when it repeats the last STAR point. A STAR ending at XYZ followed by
						// approach points XYZ, FAF gives …, XYZ, FAF.
						var approachPointsList = new List<FLTPoint>(routeData.ApproachPoints);
						if (approachPointsList.Any())
						{
							if (routeData.STARPoints == null)
							{
								routeData.STARPoints = new List<FLTPoint>();
							}

							lastStarPointAdded = approachPointsList.First().Identifier;
							if (routeData.STARPoints.Any() && routeData.STARPoints.Last().Identifier == lastStarPointAdded)
							{
								approachPointsList.RemoveAt(0);
							}

							routeData.STARPoints.AddRange(approachPointsList);
						}
					}

					routeData.ApproachDistance = approachDistance.In(new NauticalMile());

					// A gap between the STAR end and the approach start is counted only when both
					// paths have points and the two identifiers differ.
					if (route.STAR != null && route.STAR.Path != null && route.STAR.Path.Points.Any() &&
						route.Approach != null && route.Approach.Path != null && route.Approach.Path.Points.Any())
					{
						if (route.STAR.Path.LastPoint().Identifier != route.Approach.Path.FirstPoint().Identifier)
						{
							starDistanceCorrection += CalculateDistance(route.STAR.Path.LastPoint().Position, route.Approach.Path.FirstPoint().Position);
						}
					}

					// This replaces the earlier STARDistance. Legs of 20 nm, a 3 nm gap and a 12
					// nm approach give 35.
					routeData.STARDistance = starDistanceCorrection + approachDistance.In(new NauticalMile());
				}
			}
			catch (Exception e)
			{
				ASLogManager.Instance.GetLogger(GetType()).Debug("Error occurred getting FLT SID STAR Route Data", e);
			}

			return routeData;
		}

		/// <summary>
		/// SID identifier and source are always written. The remaining departure fields are written
		/// only when the identifier is non-empty, so without a SID the file keeps its previous
		/// departure values.
		/// </summary>
		private void UpdateFLTFileSID(FLTFile fltFile, FLTSIDSTARRouteData fltSidStarRouteData)
		{
			if (fltSidStarRouteData == null)
			{
				return;
			}

			fltFile.SIDId = fltSidStarRouteData.SIDIdentifier;
			fltFile.SIDSource = fltSidStarRouteData.SidSource;
			if (string.IsNullOrEmpty(fltFile.SIDId))
			{
				return;
			}

			fltFile.DeparturePoint = fltSidStarRouteData.DeparturePointIdentifier;
			fltFile.DepartureInfo = fltSidStarRouteData.DepartureInfo;
			fltFile.DepartureProcedureType = fltSidStarRouteData.DepartureProcedureType.ToString();
			fltFile.SIDPoints = fltSidStarRouteData.SIDPoints;
			fltFile.SIDDistance = fltSidStarRouteData.SIDDistance.ToString(System.Globalization.CultureInfo.InvariantCulture);
			fltFile.DepartureRunway = fltSidStarRouteData.DepartureRunway;
		}

		/// <summary>
		/// Same pattern as the SID update: identifier and source always, arrival fields only for a
		/// non-empty STAR identifier.
		/// </summary>
		private void UpdateFLTFileSTAR(FLTFile fltFile, FLTSIDSTARRouteData fltSidStarRouteData)
		{
			if (fltSidStarRouteData == null)
			{
				return;
			}

			fltFile.STARId = fltSidStarRouteData.STARIdentifier;
			fltFile.STARSource = fltSidStarRouteData.StarSource;
			if (string.IsNullOrEmpty(fltFile.STARId))
			{
				return;
			}

			fltFile.ArrivalPoint = fltSidStarRouteData.ArrivalPointIdentifier;
			fltFile.ArrivalInfo = fltSidStarRouteData.ArrivalInfo;
			fltFile.STARPoints = fltSidStarRouteData.STARPoints;
			fltFile.STARDistance = fltSidStarRouteData.STARDistance.ToString(System.Globalization.CultureInfo.InvariantCulture);
			fltFile.DestinationRunway = fltSidStarRouteData.DestinationRunway;
		}

		private void UpdateFLTFileApproach(FLTFile fltFile, FLTSIDSTARRouteData fltSidStarRouteData)
		{
			if (fltSidStarRouteData == null)
			{
				return;
			}

			fltFile.ApproachId = fltSidStarRouteData.ApproachIdentifier;
			if (string.IsNullOrEmpty(fltFile.ApproachId))
			{
				return;
			}

			// Without a STAR, arrival fields come from the approach. STARDistance then holds the
			// approach distance alone, and STARPoints already include the approach points merged
			// earlier.
			if (string.IsNullOrEmpty(fltSidStarRouteData.STARIdentifier))
			{
				fltFile.ArrivalPoint = fltSidStarRouteData.ArrivalPointIdentifier;
				fltFile.ArrivalInfo = fltSidStarRouteData.ArrivalInfo;
				fltFile.STARDistance = fltSidStarRouteData.ApproachDistance.ToString(System.Globalization.CultureInfo.InvariantCulture);
				fltFile.DestinationRunway = fltSidStarRouteData.DestinationRunway;
				fltFile.STARPoints = fltSidStarRouteData.STARPoints;
			}

			fltFile.ApproachPathIdentifier = fltSidStarRouteData.ApproachPathIdentifier;
			fltFile.ApproachPoints = fltSidStarRouteData.ApproachPoints;
			fltFile.ApproachDistance = fltSidStarRouteData.ApproachDistance.ToString(System.Globalization.CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Joins the codes of entries whose ShouldFileTo is false with single spaces, so deselected
		/// A and B give "A B". Returns empty when the collection is not an AFTNAddressesCollection
		/// or nothing is deselected.
		/// </summary>
		private string GetDeselectedAFTNAddresses(IAFTNAddressesCollection userSpecifiedAftnAdresses)
		{
			var sb = new System.Text.StringBuilder();
			var coll = userSpecifiedAftnAdresses as AFTNAddressesCollection;

			if (coll == null)
			{
				return string.Empty;
			}

			foreach (var userAftnAdd in coll.OfType<EAFTNAddress>())
			{
				if (!userAftnAdd.ShouldFileTo)
				{
					if (sb.Length == 0)
					{
						sb.Append(userAftnAdd.Code);
					}
					else
					{
						sb.AppendFormat(" {0}", userAftnAdd.Code);
					}
				}
			}

			return sb.ToString();
		}

		/// <summary>
		/// Reads aptdata.csv from the current account's shared NDB data directory. Returns an empty
		/// list for a null user or a missing file.
		/// </summary>
		private List<string> LoadAptDataFromCSV(IUser user)
		{
			var aptsData = new List<string>();
			try
			{
				if (user != null)
				{
					var sharedLocationPath = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.NDBData, user.CurrentAccount).Name;
					var csvFilepath = new ASFileName(string.Format(@"{0}\{1}", sharedLocationPath, "aptdata.csv"));
					if (csvFilepath.Exists)
					{
						using (var stream = new System.IO.FileStream(csvFilepath.ToString(), System.IO.FileMode.Open, System.IO.FileAccess.Read))
						{
							try
							{
								var reader = new System.IO.StreamReader(stream);
								// The first line is read before the loop and never added. Each
								// later non-empty line is kept, and blank lines are dropped.
								string line = reader.ReadLine();
								while (line != null)
								{
									line = reader.ReadLine();
									if (!string.IsNullOrEmpty(line))
									{
										aptsData.Add(line);
									}
								}
							}
							catch (Exception ex)
							{
								// The inner failure is rethrown with its message only. The outer
								// handler logs it as a warning and returns whatever lines were
								// already collected.
								throw new Exception(ex.Message);
							}
							finally
							{
								stream.Close();
							}
						}
					}
				}
			}
			catch (Exception e)
			{
				ASLogManager.Instance.GetLogger(GetType()).Warning("AptData.csv - Error reading data - " + e.Message, e);
			}

			return aptsData;
		}

		/// <summary>
		/// True only when the flight is marked for PDP planning, has an enroute alternate, a PDP
		/// point with identifier and position, and a route carrying both fuel and time packages,
		/// and needs no PDP recalculation.
		/// </summary>
		private bool IsValidPDPFlight(EFlightSpecification flightSpec)
		{
			if (flightSpec.IsPDPPlanningFlight == false)
			{
				return false;
			}

			if (flightSpec.PDPEnrouteAlternateAirport == null)
			{
				return false;
			}

			if (flightSpec.PDPPoint == null || string.IsNullOrEmpty(flightSpec.PDPPoint.Identifier))
			{
				return false;
			}

			if (flightSpec.PDPPoint.Position == null)
			{
				return false;
			}

			if (flightSpec.PDPRoute == null || ((EFlightRoute)flightSpec.PDPRoute).PDPFuelPackage == null || ((EFlightRoute)flightSpec.PDPRoute).PDPTimePackage == null)
			{
				return false;
			}

			// Check if PDP flight is "invalid" (meaning one of the flight planning specs has been changed)
			if (flightSpec.NeedPDPPlanningReCalc)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Resolves the ATC route only when no resolution is stored yet. Returns an empty list for
		/// a null route or a failed resolution, and otherwise passes isDPPlanningRoute through to
		/// GetFLTRoute.
		/// </summary>
		private IEnumerable<FLTRoutePoint> GetWaypointListFromATCRoute(EFlightRoute flightRoute, System.DateTime dateTime, IUser user, bool isDPPlanningRoute = false)
		{
			var routePoints = new List<FLTRoutePoint>();

			if (flightRoute == null)
			{
				return routePoints;
			}

			// resolve the ATC route
			if (flightRoute.ResolvedAtcRoute == null)
			{
				UpdateResolvedATCRoute(flightRoute, dateTime, user);
			}

			ResolvedATCRoute resolvedATCRoute = flightRoute.ResolvedAtcRoute;
			if (resolvedATCRoute == null)
			{
				return routePoints;
			}

			return GetFLTRoute(resolvedATCRoute.Route, flightRoute, dateTime, isDPPlanningRoute);
		}

		private IEnumerable<FLTRoutePoint> GetWaypointListFromPDPATCRoute(EPDPRoute pdpRoute, System.DateTime departureTime, IUser user)
		{
			var routePoints = new List<FLTRoutePoint>();

			if (pdpRoute == null)
			{
				return routePoints;
			}

			// A PDP route is always resolved afresh. The general method then resolves again only
			// if ResolvedAtcRoute is still null, and it runs with isDPPlanningRoute at its default
			// of false.
			UpdateResolvedATCRoute(pdpRoute, departureTime, user);

			return GetWaypointListFromATCRoute(pdpRoute, departureTime, user);
		}
	}
}
