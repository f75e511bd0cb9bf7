/*
 * Requests a flight risk assessment from the risk assessment client in two calls that share one
 * request shape. GetRiskAssessmentUri sends the flight without a token or embed key, and returns
 * the page address together with the token and embed key from the reply. GetRiskAssessmentLink
 * sends the same flight data plus a token and embed key, such as those from an earlier
 * GetRiskAssessmentUri reply, and returns the client's string. CreateRequest builds both requests,
 * so the flight fields are filled the same way in each.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RiskAssessmentServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services.RiskAssessmentService
{
    /// <summary>A point of the route: latitude and longitude as decimal degrees, altitude as its flight level.</summary>
    [DataContract]
    public class WayPoint
    {
        /// <summary>
        /// DataContract members are serialized by name, so renaming a property changes what goes
        /// over the wire; the values are strings, so their format is whatever the caller puts in.
        /// </summary>
        [DataMember] public string Latitude { get; set; }
        [DataMember] public string Longitude { get; set; }
        [DataMember] public string Altitude { get; set; }
    }

    /// <summary>The page of a flight's risk assessment, with the embed key and token that name the assessment.</summary>
    public class RiskAssessmentUri
    {
        public Uri Uri { get; set; }
        public string Embed_key { get; set; }
        public string Token { get; set; }
    }

    /// <summary>
    /// Sends a flight's airports, times, waypoints and aircraft, under the account's risk
    /// assessment login, to the risk assessment service.
    /// </summary>
    public class RiskAssessmentWebService : WebServiceClientOwner<RiskAssessmentClient>, IRiskAssessmentService
    {
        public RiskAssessmentWebService(RiskAssessmentClient client) : base(client)
        {
        }

        public RiskAssessmentUri GetRiskAssessmentUri(string login, string password, string departureIcao, string destinationIcao, IEnumerable<WayPoint> wayPoints, DateTime startTime, DateTime endTime, string tailNumber, string flightNumber, List<string> alternateAirports)
        {
            var reply = Client.GetRiskAssessmentUri(CreateRequest(login, password, null, null, departureIcao, destinationIcao, wayPoints, startTime, endTime, tailNumber, flightNumber, alternateAirports));
            // new Uri throws on a null, relative or malformed address, so a reply without a usable
            // absolute Uri fails here rather than later.
            return new RiskAssessmentUri { Uri = new Uri(reply.Uri), Embed_key = reply.Embed_key, Token = reply.Token };
        }

        public string GetRiskAssessmentLink(string login, string password, string token, string embedKey, string departureIcao, string destinationIcao, IEnumerable<WayPoint> wayPoints, DateTime startTime, DateTime endTime, string tailNumber, string flightNumber, List<string> alternateAirports)
        {
            return Client.GetRiskAssessmentLink(CreateRequest(login, password, token, embedKey, departureIcao, destinationIcao, wayPoints, startTime, endTime, tailNumber, flightNumber, alternateAirports));
        }

        /// <summary>
        /// Null wayPoints or alternateAirports stay null instead of becoming empty arrays. ToArray
        /// copies the sequences, so later changes to the caller's list do not reach the request.
        /// </summary>
        private static RiskAssessmentRequest CreateRequest(string login, string password, string token, string embedKey, string departureIcao, string destinationIcao, IEnumerable<WayPoint> wayPoints, DateTime startTime, DateTime endTime, string tailNumber, string flightNumber, List<string> alternateAirports)
        {
            return new RiskAssessmentRequest
            {
                Login = login,
                Password = password,
                Token = token,
                Embed_key = embedKey,
                DepartureIcao = departureIcao,
                DestinationIcao = destinationIcao,
                WayPoints = wayPoints?.ToArray(),
                StartTime = startTime,
                EndTime = endTime,
                TailNumber = tailNumber,
                FlightNumber = flightNumber,
                AlternateAirports = alternateAirports?.ToArray()
            };
        }
    }
}
