// Stand-in back-end (see Program.cs): the services a flight calls while it is planned. MEL data
// answers the open items of a tail from data/mel.txt; runway selection takes the
// account's preferred runway of data/runwaypreferences.txt, else the longest of data/runways.txt (no
// wind is known here); risk assessment keeps each assessment it opens and serves its PDF, made from
// the request's waypoints, under .../RiskAssessmentFiles/.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.MelDataServiceReference;
using SelnoTix.Foundation.ASWebServices.RiskAssessmentServiceReference;
using SelnoTix.Foundation.ASWebServices.RunwaySelectionServiceReference;
using UglyToad.PdfPig.Content;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class MelDataStandIn : IMelDataService
    {
        private readonly DataFiles m_Data;

        public MelDataStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>The rows of data/mel.txt (account;tail;ATA;description) of the tail; none gives an empty list.</summary>
        public ActiveMelItemsResponse GetActiveMelItems(string tailNumber)
        {
            var items = m_Data.Rows("mel").Where(r => string.Equals(r[1], tailNumber?.Trim(), StringComparison.OrdinalIgnoreCase))
                              .Select(r => new MelItem { AtaIdentifier = r[2], Description = r[3] });
            return new ActiveMelItemsResponse { Items = items.ToArray() };
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RunwaySelectionStandIn : IRunwaySelection
    {
        private readonly DataFiles m_Data;

        public RunwaySelectionStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>
        /// The runway that data/runwaypreferences.txt (account;ICAO;TakeOff or Landing;runway) names
        /// for the account, else the longest; null when the airport has no runways.
        /// </summary>
        public RunwayInformation GetSelectedRunway(RunwaySelectionRequest request)
        {
            var runways = Runways(request);
            string preferred = m_Data.Rows("runwaypreferences")
                .FirstOrDefault(r => Same(r[0], request.CustomerName) && Same(r[1], request.AirportIcao) && Same(r[2], request.Usage.ToString()))?[3];
            var chosen = runways.FirstOrDefault(r => preferred != null && Same(Id(r.RunwayIdentifier), Id(preferred)));
            if (chosen != null)
                chosen.RunwaySelectionReport = "RWY " + chosen.RunwayIdentifier + ": the account's preferred " + request.Usage + " runway at " + chosen.AirportIcaoIdentifier + " (no wind taken into account).";
            else if ((chosen = runways.FirstOrDefault()) != null)
                chosen.RunwaySelectionReport = "RWY " + chosen.RunwayIdentifier + ": the longest runway at " + chosen.AirportIcaoIdentifier + " (no wind taken into account).";
            m_Data.Record("runwayselections", request.CustomerName, request.AirportIcao, request.Usage, request.Gufi, chosen?.RunwayIdentifier);
            return chosen;
        }

        public RunwayInformation[] RetrieveRunways(RunwaySelectionRequest request) => Runways(request).ToArray();

        /// <summary>
        /// The runways of data/runways.txt (ICAO;runway;length m;SIDs;STARs, procedures comma-separated,
        /// '!' before one that is not to be used) at the airport, longest first.
        /// </summary>
        private List<RunwayInformation> Runways(RunwaySelectionRequest request)
        {
            return m_Data.Rows("runways").Where(r => Same(r[0], request?.AirportIcao))
                .OrderByDescending(r => double.Parse(r[2], CultureInfo.InvariantCulture))
                .Select(r => new RunwayInformation
                {
                    AirportIcaoIdentifier = r[0].ToUpperInvariant(),
                    RunwayIdentifier = r[1],
                    RunwaySelectionReport = string.Empty,
                    SidInfoList = request.Usage == RunwayUsage.TakeOff ? Procedures(r[3]) : new ProcedureInformation[0],
                    StarInfoList = request.Usage == RunwayUsage.Landing ? Procedures(r[4]) : new ProcedureInformation[0]
                }).ToList();
        }

        private static ProcedureInformation[] Procedures(string list)
        {
            return list.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                       .Select(p => new ProcedureInformation { Identifier = p.Trim().TrimStart('!'), NoUse = p.Trim().StartsWith("!") }).ToArray();
        }

        private static string Id(string runway) => runway.Trim().ToUpperInvariant().Replace("RW", string.Empty);

        private static bool Same(string a, string b) => string.Equals(a?.Trim(), b?.Trim(), StringComparison.OrdinalIgnoreCase);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RiskAssessmentStandIn : HttpStandIn, IRiskAssessment
    {
        private readonly DataFiles m_Data;
        private readonly string m_BaseAddress;

        /// <param name="baseAddress">The stand-in's own address, e.g. http://127.0.0.1:8740/</param>
        public RiskAssessmentStandIn(DataFiles data, string baseAddress, string prefix)
            : base(prefix)
        {
            m_Data = data;
            m_BaseAddress = baseAddress;
        }

        /// <summary>
        /// Opens an assessment of the flight: its token and embed key are new, and the request is kept
        /// under them in data/records/riskassessments.txt.
        /// </summary>
        public RiskAssessmentUriReply GetRiskAssessmentUri(RiskAssessmentRequest request)
        {
            Check(request);
            string token = Guid.NewGuid().ToString("N"), key = Guid.NewGuid().ToString("N").Substring(0, 12);
            m_Data.Record("riskassessments", token, key, request.Login, request.DepartureIcao, request.DestinationIcao, request.TailNumber, request.FlightNumber,
                          request.StartTime.ToString("s"), request.EndTime.ToString("s"));
            return new RiskAssessmentUriReply { Uri = m_BaseAddress + "RiskAssessmentFiles/" + token + ".html?embed_key=" + key, Embed_key = key, Token = token };
        }

        /// <summary>
        /// Writes the PDF of the assessment that token and embed key name (its flight and the request's
        /// waypoints) and answers its absolute link.
        /// </summary>
        public string GetRiskAssessmentLink(RiskAssessmentRequest request)
        {
            Check(request);
            var opened = m_Data.Records("riskassessments").FirstOrDefault(r => r[0] == request.Token && r[1] == request.Embed_key)
                         ?? throw new FaultException("No risk assessment has the token '" + request.Token + "' and that embed key.");
            var lines = new List<string>
            {
                "RISK ASSESSMENT " + opened[3] + " - " + opened[4],
                "Aircraft " + request.TailNumber + "   Flight " + request.FlightNumber,
                "From " + request.StartTime.ToString("yyyy-MM-dd HH:mm") + " to " + request.EndTime.ToString("yyyy-MM-dd HH:mm") + " UTC",
                "Alternates: " + string.Join(" ", request.AlternateAirports ?? new string[0]),
                string.Empty,
                "Waypoint  Latitude  Longitude  Altitude"
            };
            lines.AddRange((request.WayPoints ?? new SelnoTix.Foundation.ASWebServices.Services.RiskAssessmentService.WayPoint[0])
                           .Select((w, i) => (i + 1).ToString().PadRight(10) + w.Latitude + "  " + w.Longitude + "  " + w.Altitude));
            File.WriteAllBytes(m_Data.RecordPath("riskassessment_" + request.Token + ".pdf"), Pdf.Make(lines, PageSize.A4));
            return m_BaseAddress + "RiskAssessmentFiles/" + request.Token + ".pdf";
        }

        // GET .../RiskAssessmentFiles/<token>.pdf answers the PDF written for the token, <token>.html
        // the page of the assessment opened under the token.
        protected override void Answer(HttpListenerContext context)
        {
            string name = Path.GetFileName(context.Request.Url.AbsolutePath);
            string path = m_Data.RecordPath("riskassessment_" + name);
            var opened = m_Data.Records("riskassessments").FirstOrDefault(r => r[0] + ".html" == name);
            byte[] body = name.EndsWith(".pdf") && File.Exists(path) ? File.ReadAllBytes(path)
                        : opened != null ? System.Text.Encoding.UTF8.GetBytes("<html><body><h1>Risk assessment " + WebUtility.HtmlEncode(opened[3] + " - " + opened[4])
                                                                                 + "</h1><p>" + WebUtility.HtmlEncode(opened[5] + " " + opened[6] + ", " + opened[7] + " to " + opened[8]) + "</p></body></html>")
                        : new byte[0];
            context.Response.StatusCode = body.Length > 0 ? 200 : 404;
            context.Response.ContentType = name.EndsWith(".pdf") ? "application/pdf" : "text/html";
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }

        private static void Check(RiskAssessmentRequest request)
        {
            if (string.IsNullOrWhiteSpace(request?.Login) || string.IsNullOrEmpty(request.Password))
                throw new FaultException("The risk assessment login and password must be given.");
            if (string.IsNullOrWhiteSpace(request.DepartureIcao) || string.IsNullOrWhiteSpace(request.DestinationIcao))
                throw new FaultException("The departure and the destination airport must be given.");
        }
    }
}
