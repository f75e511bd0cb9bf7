/*
 * Turns a flight log into a provider request for a RAIM prediction and sends it to a reporting web
 * service. GetDWIRequest combines credentials and prediction parameters from Settings with the
 * aircraft's receiver options. It adds one route per leg, the main leg and then each alternate leg
 * starting at the destination, plus a list of airports with minute offsets. AddRoute and
 * AddWayPoints turn navigation events into timed points, and GetWayPointRNP picks each point's
 * RNP. GetRequestXml serialises the built request, and GetRaimPrediction sends it and wraps the
 * returned bytes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Pressure;
using ASRaimPrediction.Entity;
using ASRaimPrediction.ReportingService;

namespace ASRaimPrediction.Mediator
{
    public class MRaimPredictionAdapterDWI : MRaimPredictionAdapter
    {
        public MRaimPredictionAdapterDWI(
            IUser user,
            IRaimPredictionSettings settings) : base(user, settings){ }

        private DWIRequest? GetDWIRequest(
            IUser user,
            IEAircraftRaimSettings aircraftRaimSettings,
            string atcCallsign,
            string tailNumber,
            EFlightLog flightLog,
            IAirport alternate1,
            IAirport alternate2)
        {
            // Without aircraft settings no request is built, and both public entry points treat
            // the null as nothing to send, giving empty XML or a null result.
            if (aircraftRaimSettings == null)
            {
                return null;
            }

            var routes = new List<RequestRoute>();
            var request = new DWIRequest()
            {
                TestMode = Settings.TestMode,
                User = Settings.User,
                Password = Settings.Password,
                BaroAided = aircraftRaimSettings.BaroAided,
                FlightId = atcCallsign,
                IntervalMinutes = Settings.IntervalMinutes,
                MaskAngle = Settings.MaskAngle,
                TailNumber = tailNumber,
                Offsets = new OffsetRequest()
                {
                    Count = Settings.OffsetCount,
                    Minutes = Settings.OffsetMinutes
                },
                SelectiveAvailability = aircraftRaimSettings.SelectiveAvailability,
                Customer = user.CurrentAccount.Name,
                DefaultRNP = Settings.RNPEnroute,
            };

            try
            {
                // Algorithm must match an enum member name such as FD or FDE; the receiver value
                // gets an "Item" prefix, so "129" becomes Item129 and "145_146" becomes
                // Item145_146.
                request.Algorithm = (RaimAlgorithmType)Enum.Parse(
                    typeof(RaimAlgorithmType), 
                    aircraftRaimSettings.Algorithm);
                request.Receiver = (GpsReceiverType)Enum.Parse(
                    typeof(GpsReceiverType),
                    "Item" + aircraftRaimSettings.Receiver);
            }
            catch (Exception)
            {
                // Any parse failure surfaces as this generic exception with a fixed message, and
                // the original exception and the offending value are dropped.
                throw new Exception("Invalid value in Raim.csv"); 
            }

            // Alternate legs start when the destination is reached, at departure plus the planned
            // destination time; for example, 10:00 plus 2 h 15 min gives 12:15.
            var alternateDepartureTime = flightLog.DepartureTime.Add(flightLog.TripPackage.TimePackage.DestinationTime.TimeSpan);


            AddRoute(
                routes, 
                RouteType.Destination, 
                flightLog.DepartureAirport,
                flightLog.DestinationAirport,
                flightLog.DepartureTime,
                flightLog.GetFlightSequence().NavEvents);


            // An alternate leg is added only when the flight log holds a sequence for it, and it
            // runs from the destination to the alternate airport passed in.
            if (flightLog.Alternate1Sequence != null)
            {
                AddRoute(
                    routes,
                    RouteType.Alternate1,
                    flightLog.DestinationAirport,
                    alternate1,
                    alternateDepartureTime,
                    flightLog.Alternate1Sequence.NavEvents);
            }

            if (flightLog.Alternate2Sequence != null)
            {
                AddRoute(
                    routes,
                    RouteType.Alternate2,
                    flightLog.DestinationAirport,
                    alternate2,
                    alternateDepartureTime,
                    flightLog.Alternate2Sequence.NavEvents);
            }

            request.Routes = routes.ToArray();

            // Airport offsets are minutes from the original departure: the destination sits at the
            // planned trip time, and each alternate at that plus its own leg time, e.g. 135 + 40 =
            // 175. Every entry carries the original DepartureTime.
            var baseMinutes = flightLog.TripPackage.TimePackage.DestinationTime.TimeSpan.TotalMinutes;
            var airports = new List<RequestAirport>();

            AddToAirportList(
                airports, 
                flightLog.DepartureAirport, 
                0, 
                Settings.RNPDep, 
                flightLog.DepartureTime);

            AddToAirportList(
                airports, 
                flightLog.DestinationAirport, 
                baseMinutes, 
                Settings.RNPDest, 
                flightLog.DepartureTime);

            // Alternate airports are listed whenever the argument is non-null, independent of
            // whether a route was added for them above.
            if (alternate1 != null)
            {
                AddToAirportList(
                    airports,
                    alternate1,
                    flightLog.TripPackage.TimePackage.Alternate1Time.TimeSpan.TotalMinutes + baseMinutes,
                    Settings.RNPAlt,
                    flightLog.DepartureTime);
            }

            if (alternate2 != null)
            {
                AddToAirportList(
                    airports,
                    alternate2,
                    flightLog.TripPackage.TimePackage.Alternate2Time.TimeSpan.TotalMinutes + baseMinutes,
                    Settings.RNPAlt,
                    flightLog.DepartureTime);
            }

            request.Airports = airports.ToArray();

            return request;
        }

        /// <summary>
        /// The route joins the list before its waypoints exist; RequestRoute is a class, so the
        /// Waypoints set at the end still reach the list. Points start with the departure airport
        /// at minute 0, with departure RNP and airport elevation. The destination gets no point of
        /// its own; its identifier only steers the RNP choice.
        /// </summary>
        private void AddRoute(
            List<RequestRoute> routes,
            RouteType routeType,
            IAirport departureAirport,
            IAirport destinationAirport,
            DateTime departureTime, 
            IEnumerable<IEFlightNavEvent> navEvents)
        {
            var route = new RequestRoute()
            {
                Departure = departureAirport.Identifier,
                Destination = destinationAirport.Identifier,
                Type = routeType,
            };

            routes.Add(route);

            var routePoints = new List<RequestPoint>();
            var departureElevation = departureAirport.AirportElevation;

            routePoints.Add(new RequestPoint()
            {
                ElevationFeet = departureElevation,
                Latitude = departureAirport.Position.Latitude,
                Longitude = departureAirport.Position.Longitude,
                MinutesFromDeparture = 0,
                Name = departureAirport.Identifier,
                RNP = Settings.RNPDep,
            });

            AddWayPoints(routePoints, navEvents, departureTime, destinationAirport.Identifier);

            route.Waypoints = new RequestPointListOfRequestPointLaPHntow()
            {
                DepartureTime = departureTime,
                Points = routePoints.ToArray()
            };
        }

        /// <summary>
        /// Events lacking a navigation position or waypoint are skipped and never become the
        /// previous event. Entry times are forced to be non-decreasing, and a clamped time is
        /// written back to the event itself, so the flight log changes too. Example: previous
        /// 10:42, current 10:40, departure 10:00 gives 42 minutes, not 40.
        /// </summary>
        private void AddWayPoints(
            List<RequestPoint> points, 
            IEnumerable<IEFlightNavEvent> navEvents,
            DateTime departure,
            string destinationIcao)
        {
            IEFlightNavEvent? previous = null;

            foreach (var nav in navEvents)
            {
                if (nav.NAVPosition == null || nav.NAVPosition.WayPoint == null)
                {
                    continue;
                }

                var entryTime = nav.EntryTime;

                if (previous != null && entryTime < previous.EntryTime)
                {
                    // if not a typical ascending flight
                    nav.EntryTime = previous.EntryTime;
                    entryTime = nav.EntryTime;
                }

                // Elevation is truncated to whole feet before conversion, and the standard
                // altitude's BaseValue becomes the point's ElevationFeet.
                var elevation = new ASFeetFlightLevel((int)nav.Position.Elevation);
                var stdMsl = elevation.CalculateStandardAltitude().BaseValue;

                points.Add(new RequestPoint()
                {
                    ElevationFeet = stdMsl,
                    Latitude = nav.Position.Latitude,
                    Longitude = nav.Position.Longitude,
                    MinutesFromDeparture = entryTime.Subtract(departure).TotalMinutes,
                    Name = nav.NAVPosition.WayPoint.Id,
                    RNP = GetWayPointRNP(nav, destinationIcao)
                });

                previous = nav;
            }
        }

        /// <summary>
        /// Checks run in order, so an event flagged both SID and STAR gets the departure RNP. The
        /// destination match is an exact, case-sensitive identifier comparison, and everything else
        /// gets the en-route RNP.
        /// </summary>
        private double GetWayPointRNP(IEFlightNavEvent wayPoint, string destination)
        {
            if (wayPoint.IsSIDProcedure)
            {
                return Settings.RNPDep;
            }

            if (wayPoint.IsSTARProcedure || wayPoint.NAVPosition.WayPoint.Id.Equals(destination))
            {
                return Settings.RNPDest;
            }

            return Settings.RNPEnroute;
        }

        /// <summary>
        /// Builds the same request GetRaimPrediction sends and serialises its public properties
        /// with XmlSerializer. Returns an empty string when no aircraft settings were given, while
        /// parse errors still throw.
        /// </summary>
        public override string GetRequestXml(
            IUser user,
            IEAircraftRaimSettings aircraftRaimSettings,
            string atcCallsign,
            string tailNumber,
            EFlightLog flightLog,
            IAirport alternate1,
            IAirport alternate2)
        {
            var request = GetDWIRequest(user, aircraftRaimSettings, atcCallsign, tailNumber, flightLog, alternate1, alternate2);
            if (request == null)
            {
                return "";
            }

            var serializer = new XmlSerializer(request.GetType());
            using (TextWriter textWriter = new StringWriter())
            {
                serializer.Serialize(textWriter, request);
                return textWriter.ToString();
            }
        }

        /// <summary>
        /// Returns null when the account name is not enabled or no request could be built.
        /// Otherwise Succeeded is always true, because any build or service failure is logged as a
        /// warning and rethrown instead of producing a failed result.
        /// </summary>
        public override ERaimPredictionResult GetRaimPrediction(ERaimPredictionRequest request)
        {
            if (!IsEnabled(request.PPSName))
            {
                return null;
            }

            try
            {
                var dwiRequest = GetDWIRequest(request.User, request.AircraftRaimSettings, request.AtcCallsign, request.TailNumber, request.FlightLog, request.Alternate1, request.Alternate2);
                if (dwiRequest == null)
                {
                    return null;
                }

                // Binding and endpoint come from the base adapter; the client is disposed after
                // the single call, which uses the template name from Settings, and the service's
                // bytes are passed on unchanged.
                using (var client = new ReportingServiceClient(GetBinding(), GetEndpointAddress()))
                {
                    var result = client.GetDWIRaimPredictionSummary(Settings.ReportTemplateName, dwiRequest);
                    return new ERaimPredictionResult(true, result);
                }
            }
            catch (Exception ex)
            {
                Logger.Warning($"Error while reading Raim prediction: {ex.Message}");
                throw;
            }
        }
    }
}
