/*
 * Builds a risk assessment request from a flight specification and its route, then calls a risk
 * assessment web service resolved from the shared factory container, in two steps.
 * GetRiskAssessmentUri sends the airports, the trimmed waypoints, the time window and the aircraft
 * data. It returns the resulting Uri in a RiskAssessmentUriResponse and stores the returned embed
 * key and token on the flight specification. GetRiskAssessmentPdf needs that embed key to be set,
 * so it only produces a file after a successful Uri call; it sends the key and token back with the
 * same flight data and downloads the linked PDF into the user's temp PDF directory. Both methods
 * use GetValueWithXNumbers to cut coordinates to four decimals.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Services.RiskAssessmentService;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.IO;
using Unity;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.RiskAssessment
{
    public class MRiskAssessmentAdapter
    {
        private static readonly SelnoTix.Utility.ASErrorHandling.ASLog Log = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MRiskAssessmentAdapter));

        #region PDF
        /// <summary>
        /// Returns the full path of the downloaded PDF, or an empty string when the flight, the
        /// route, its waypoints or the embed key are missing. Any failure after those checks,
        /// including a null departure airport, destination or aircraft, is logged as critical and
        /// rethrown with its stack trace intact.
        /// </summary>
        public static string GetRiskAssessmentPdf(IEFlightSpecification flightSpec, EFlightRoute route, TimeSpan routeTime)
        {
            if (flightSpec == null || flightSpec.RiskAssessment_Embed_key == null || route == null || route.RouteWaypoints == null)
            {
                return String.Empty;
            }

            try
            {
                // Alternates are added in the fixed order ALT1, ALT2, DALT and null ones are
                // skipped, so the list holds zero to three identifiers.
                List<string> alternateAirports = new List<string>();
                if (flightSpec.ALT1 != null)
                {
                    alternateAirports.Add(flightSpec.ALT1.Identifier);

                }
                if (flightSpec.ALT2 != null)
                {
                    alternateAirports.Add(flightSpec.ALT2.Identifier);
                }
                if (flightSpec.DALT != null)
                {
                    alternateAirports.Add(flightSpec.DALT.Identifier);
                }

                var departureIcao = flightSpec.DepartureAirport.Identifier;
                var destinationIcao = flightSpec.DestinationAirport.Identifier;
                var startTime = flightSpec.DepartureTime;
                // The assessment window runs from departure to departure plus route time; for
                // example, a 10:00 departure with a 2h30m route gives an end time of 12:30.
                var endTime = flightSpec.DepartureTime.AddMilliseconds(routeTime.TotalMilliseconds);
                var tailNumber = flightSpec.Aircraft.TailNumber;
                var flightNumber = flightSpec.FLTNumber;
                // This is a deferred query. Each route waypoint becomes a WayPoint with its
                // latitude and longitude cut to four decimals and its flight level as altitude,
                // built only when the service enumerates the sequence.
                var wayPoints = route.RouteWaypoints.Select(x => new WayPoint
                {
                    Latitude = GetValueWithXNumbers(x.Latitude, 4),
                    Longitude = GetValueWithXNumbers(x.Longitude, 4),
                    Altitude = x.FlightLevel
                });

                // Credentials come from the configuration of the flight's user, which is looked up
                // once for each of the two values.
                var login = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpec.User).RiskAssessment.User;
                var password = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpec.User).RiskAssessment.Password;

                // The token and embed key stored by GetRiskAssessmentUri are sent back here, so
                // the link refers to that same assessment.
                var downloadUri = SelnoTix.Foundation.ASWebServices.WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<SelnoTix.Foundation.ASWebServices.Interfaces.IRiskAssessmentServiceFactory>().GetRiskAssessmentService().GetRiskAssessmentLink(login, password, flightSpec.RiskAssessment_Token, flightSpec.RiskAssessment_Embed_key, departureIcao, destinationIcao, wayPoints, startTime, endTime, tailNumber, flightNumber, alternateAirports);
                // A new GUID file name keeps each download from overwriting an earlier one in the
                // temp directory.
                var targetFile = Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempPDFsDir().Path, $"{Guid.NewGuid().ToString()}.pdf");
                using (var httpClient = new WebClient())
                {
                    httpClient.DownloadFile(downloadUri, targetFile);
                }

                return targetFile;

            }
            catch (Exception e)
            {
                Log.CriticalError("Unable to fetch Risk Assessment PDF file.", e);
                throw;
            }
        }
        #endregion

        #region Uri

        /// <summary>
        /// Catches every exception from its body. Invalid input or a service failure returns Status
        /// false with a Message and clears the embed key on the flight, so a later PDF request
        /// returns an empty string instead of reusing an old key. On success Status is true, Value
        /// holds the Uri and Message stays null.
        /// </summary>
        public static RiskAssessmentUriResponse GetRiskAssessmentUri(IEFlightSpecification flightSpec, EFlightRoute route, TimeSpan routeTime)
        {
            RiskAssessmentUriResponse returnValue = new RiskAssessmentUriResponse();
            try
            {
                // A missing embed key is not a failure here, because this call is what produces
                // it.
                if (flightSpec == null ||  route == null || route.RouteWaypoints == null)
                {
                    returnValue.Status = false;
                    returnValue.Message = "Invalid call parameters to fetch Risk Assessment Uri!";
                    if (flightSpec != null)
                    {
                        flightSpec.RiskAssessment_Embed_key = null;
                    }
                }
                else
                {
                    List<string> alternateAirports = new List<string>();
                    if (flightSpec.ALT1 != null)
                    {
                        alternateAirports.Add(flightSpec.ALT1.Identifier);

                    }
                    if (flightSpec.ALT2 != null)
                    {
                        alternateAirports.Add(flightSpec.ALT2.Identifier);
                    }
                    if (flightSpec.DALT != null)
                    {
                        alternateAirports.Add(flightSpec.DALT.Identifier);
                    }

                    var departureIcao = flightSpec.DepartureAirport.Identifier;
                    var destinationIcao = flightSpec.DestinationAirport.Identifier;
                    var startTime = flightSpec.DepartureTime;
                    var endTime = flightSpec.DepartureTime.AddMilliseconds(routeTime.TotalMilliseconds);
                    var tailNumber = flightSpec.Aircraft.TailNumber;
                    var flightNumber = flightSpec.FLTNumber;
                    var wayPoints = route.RouteWaypoints.Select(x => new WayPoint
                    {
                        Latitude = GetValueWithXNumbers(x.Latitude, 4),
                        Longitude = GetValueWithXNumbers(x.Longitude, 4),
                        Altitude = x.FlightLevel
                    });

                    var login = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpec.User).RiskAssessment.User;
                    var password = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(flightSpec.User).RiskAssessment.Password;

                    var riskAssessmentResult = SelnoTix.Foundation.ASWebServices.WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<SelnoTix.Foundation.ASWebServices.Interfaces.IRiskAssessmentServiceFactory>().GetRiskAssessmentService().GetRiskAssessmentUri(login, password, departureIcao, destinationIcao, wayPoints, startTime, endTime, tailNumber, flightNumber, alternateAirports);

                    // The embed key and token written onto the flight specification below are the
                    // state GetRiskAssessmentPdf later reads.
                    returnValue.Status = true;
                    returnValue.Value = riskAssessmentResult.Uri;
                    flightSpec.RiskAssessment_Embed_key = riskAssessmentResult.Embed_key;
                    flightSpec.RiskAssessment_Token = riskAssessmentResult.Token;
                }
            }
            catch (Exception e)
            {
                var logger = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MRiskAssessmentAdapter));
                logger.CriticalError("Unable to fetch Risk Assessment Uri!", e);
                returnValue.Status = false;
                returnValue.Message = "Unable to fetch Risk Assessment Uri!";
                if (flightSpec != null)
                {
                    flightSpec.RiskAssessment_Embed_key = null;
                }
            }

            return returnValue;
        }
        #endregion


        /// <summary>
        /// Keeps at most number digits after the first '.' by cutting the string, with no rounding;
        /// ',' is used only when no '.' appears after index 0. Example with number 4: "-47.123456"
        /// has its point at index 3, so size is 1 + 4 + 3 = 8 and the result is "-47.1234". "47.12"
        /// is shorter than its size of 7 and comes back unchanged. With no separator after index 0,
        /// size is number + 1 and longer strings are cut to that many characters. Null or empty
        /// input is returned as is.
        /// </summary>
        private static string GetValueWithXNumbers(string value, int number)
        {
            var retVal = value;
            if (!string.IsNullOrEmpty(value))
            {
                var size = 1 + number;
                var indexOfPoint = value.IndexOf(".");
                if (indexOfPoint > 0)
                {
                    size = size + indexOfPoint;
                }
                else
                {
                    var indexOfComa = value.IndexOf(",");
                    if (indexOfComa > 0)
                    {
                        size = size + indexOfComa;
                    }
                }

                if (value.Length > size)
                {
                    retVal = value.Substring(0, size);
                }
            }

            return retVal;
        }
    }

    /// <summary>
    /// Result of GetRiskAssessmentUri: Status reports success, Message is set only on failure and
    /// Value only on success.
    /// </summary>
    public class RiskAssessmentUriResponse
    {
        public bool Status { get; set; }
        public string Message { get; set; }
        public Uri Value { get; set; }
    }
}
