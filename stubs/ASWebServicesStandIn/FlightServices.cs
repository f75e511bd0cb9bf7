// Stand-in back-end (see Program.cs): the services a flight calls while it is planned. MEL data
// answers the open items of a tail from data/mel.txt; flight-plan validation checks the ICAO FPL
// fields it is given (or that it makes of a flight log) for their syntax; runway selection takes the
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
    public class FlightPlanValidationStandIn : IFlightPlanValidationAndRouteAssistance
    {
        private static readonly Regex s_Item7 = new Regex(@"^[A-Z0-9]{2,7}(/[A-Z][0-7]{4})?$");
        private static readonly Regex s_Item8 = new Regex(@"^[IVYZ][SNGMX]$");
        private static readonly Regex s_Item9 = new Regex(@"^(\d{1,2})?[A-Z][A-Z0-9]{1,3}/[LMHJ]$");
        private static readonly Regex s_Item10 = new Regex(@"^[A-Z0-9]+/[A-Z0-9]+$");
        private static readonly Regex s_Aerodrome = new Regex(@"^([A-Z]{4})(\d{4})$");
        private static readonly Regex s_SpeedLevel = new Regex(@"^([NK]\d{4}|M\d{3})([FA]\d{3}|[SM]\d{4}|VFR)$");
        private static readonly Regex s_RouteItem = new Regex(@"^([A-Z0-9]{2,7}|\d{2,4}[NS]\d{3,5}[EW])(/([NK]\d{4}|M\d{3})([FA]\d{3}|[SM]\d{4}))?$");
        private readonly DataFiles m_Data;

        public FlightPlanValidationStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>
        /// The flight log is written as the fields of an FPL (item 7 from the tail, 8 from the rules and
        /// type, 9 from type and wake, 13 from departure and time, 15 from speed, level and route, 16
        /// from destination and flight time) and checked as one; missing data are input errors.
        /// </summary>
        public clsFlightPlanValidationReply ValidateViaFlightLog(EDTOFlightLog flightLog)
        {
            var spec = flightLog?.FlightSpecification;
            var input = new List<InputValidationError>();
            if (string.IsNullOrWhiteSpace(spec?.User?.Account?.AccountName))
                input.Add(Input("ACCOUNT", "The flight log names no account."));
            if (spec?.FlightRoute == null || string.IsNullOrWhiteSpace(spec.FlightRoute.ATCRoute))
                input.Add(Input("ROUTE", "The flight log has no ATC route."));
            if (spec == null || spec.DepartureTime == default(DateTime))
                input.Add(Input("EOBT", "The flight log has no departure time."));
            if (input.Count > 0)
                return Reply(spec?.User?.Account?.AccountName, input, new List<IFPSError>());

            var data = spec.ATCData ?? new EDTOFlightATCData();
            var type = spec.Aircraft?.AircraftTypeSpecification?.AircraftType;
            double minutes = flightLog.FlightTimes?.ActualTime?.Value ?? 0;
            if (flightLog.FlightTimes?.ActualTime?.Unit == TimeUnit.Hours) minutes *= 60;
            if (flightLog.FlightTimes?.ActualTime?.Unit == TimeUnit.Seconds) minutes /= 60;
            var items = new Dictionary<int, string>
            {
                { 7, (spec.Aircraft?.AircraftTailNumber ?? string.Empty).Replace("-", string.Empty).ToUpperInvariant() },
                { 8, "IVYZ"[(int)data.FlightRules].ToString() + "SNGMXXX"[(int)data.ATCFlightType] },
                { 9, type?.AircraftICAOId + "/" + "LMHJ"[(int)(type?.WakeTurbulenceCategory ?? EDTOAircraftWakeTurbulenceCategory.Medium)] },
                { 13, spec.DepartureAirport?.ICAOCode + spec.DepartureTime.ToString("HHmm", CultureInfo.InvariantCulture) },
                { 15, string.Format(CultureInfo.InvariantCulture, "N{0:0000}F{1:000} ", spec.Aircraft?.TrueAirSpeed?.Value ?? 0, spec.FlightRoute.FlightLevel > 0 ? spec.FlightRoute.FlightLevel : spec.Flightlevel) + spec.FlightRoute.ATCRoute },
                { 16, spec.DestinationAirport?.ICAOCode + ((int)minutes / 60).ToString("00") + ((int)minutes % 60).ToString("00") }
            };
            return Reply(spec.User.Account.AccountName, input, Check(items));
        }

        /// <summary>
        /// The text "(FPL-item7-item8-item9-item10-item13-item15-item16[-item18])" split at its
        /// dashes; a message of another form is an input error.
        /// </summary>
        public clsFlightPlanValidationReply ValidateViaFPLString(string customerName, string fplString)
        {
            string text = Regex.Replace(fplString ?? string.Empty, @"\s+", " ").Trim();
            var input = new List<InputValidationError>();
            if (string.IsNullOrWhiteSpace(customerName))
                input.Add(Input("ACCOUNT", "No customer name was given."));
            if (!text.StartsWith("(FPL-") || !text.EndsWith(")"))
                input.Add(Input("MESSAGE", "The message is no ICAO FPL: it must start with \"(FPL-\" and end with \")\"."));
            if (input.Count > 0)
                return Reply(customerName, input, new List<IFPSError>());

            string[] fields = text.Substring(5, text.Length - 6).Split('-').Select(f => f.Trim()).ToArray();
            if (fields.Length < 7)
                return Reply(customerName, new List<InputValidationError> { Input("MESSAGE", "The FPL has " + fields.Length + " fields; items 7, 8, 9, 10, 13, 15 and 16 are needed.") }, new List<IFPSError>());
            int[] numbers = { 7, 8, 9, 10, 13, 15, 16 };
            var items = numbers.Select((n, i) => new { n, v = fields[i] }).ToDictionary(x => x.n, x => x.v);
            return Reply(customerName, input, Check(items));
        }

        private static List<IFPSError> Check(Dictionary<int, string> items)
        {
            var errors = new List<IFPSError>();
            if (!s_Item7.IsMatch(items[7]))
                errors.Add(Ifps("SYN7", "Aircraft identification '" + items[7] + "': 2 to 7 letters or digits (with /SSR code) expected."));
            if (!s_Item8.IsMatch(items[8]))
                errors.Add(Ifps("SYN8", "Flight rules and type '" + items[8] + "': one of I, V, Y, Z and one of S, N, G, M, X expected."));
            if (!s_Item9.IsMatch(items[9]))
                errors.Add(Ifps("SYN9", "Aircraft type '" + items[9] + "': ICAO type designator and wake turbulence category L, M, H or J expected."));
            if (items.ContainsKey(10) && !s_Item10.IsMatch(items[10]))
                errors.Add(Ifps("SYN10", "Equipment '" + items[10] + "': equipment/surveillance codes expected."));
            CheckAerodrome(errors, "SYN13", "Departure aerodrome and EOBT", items[13]);
            string[] route = items[15].Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (route.Length == 0 || !s_SpeedLevel.IsMatch(route[0]))
                errors.Add(Ifps("SYN15", "Route '" + items[15] + "': it must start with the cruising speed and level, e.g. N0450F350."));
            else if (route.Length == 1)
                errors.Add(Ifps("ROUTE15", "The route has no points or airways after the speed and level."));
            foreach (string item in route.Skip(1).Where(i => i != "DCT" && !s_RouteItem.IsMatch(i)))
                errors.Add(Ifps("ROUTE15", "Route item '" + item + "' is no point, airway or coordinate."));
            string[] destination = items[16].Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            CheckAerodrome(errors, "SYN16", "Destination aerodrome and total EET", destination.FirstOrDefault() ?? string.Empty);
            foreach (string alternate in destination.Skip(1).Where(a => !Regex.IsMatch(a, "^[A-Z]{4}$")))
                errors.Add(Ifps("SYN16", "Alternate aerodrome '" + alternate + "': four letters expected."));
            return errors;
        }

        private static void CheckAerodrome(List<IFPSError> errors, string code, string what, string value)
        {
            Match m = s_Aerodrome.Match(value);
            if (!m.Success)
                errors.Add(Ifps(code, what + " '" + value + "': four-letter ICAO code and four-digit time expected."));
            else if (int.Parse(m.Groups[2].Value.Substring(2)) > 59 || (code == "SYN13" && int.Parse(m.Groups[2].Value.Substring(0, 2)) > 23))
                errors.Add(Ifps(code, what + " '" + value + "': the time " + m.Groups[2].Value + " is no valid HHMM."));
        }

        private clsFlightPlanValidationReply Reply(string customer, List<InputValidationError> input, List<IFPSError> ifps)
        {
            m_Data.Record("fplvalidations", customer, input.Count == 0 && ifps.Count == 0, string.Join(" | ", input.Select(e => e.Code).Concat(ifps.Select(e => e.Code))));
            return new clsFlightPlanValidationReply { IsValid = input.Count == 0 && ifps.Count == 0, InputValidationErrors = input.ToArray(), IfpsErrors = ifps.ToArray() };
        }

        private static InputValidationError Input(string code, string text) => new InputValidationError { Code = code, Description = text, Category = "Input" };

        private static IFPSError Ifps(string code, string text) => new IFPSError { Code = "(R)" + code, Description = text, Category = code.StartsWith("ROUTE") ? "Route" : "Syntax" };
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
    public class RiskAssessmentStandIn : IRiskAssessment
    {
        private readonly DataFiles m_Data;
        private readonly string m_BaseAddress;
        private readonly HttpListener m_Listener = new HttpListener();

        /// <param name="baseAddress">The stand-in's own address, e.g. http://127.0.0.1:8740/</param>
        public RiskAssessmentStandIn(DataFiles data, string baseAddress, string prefix)
        {
            m_Data = data;
            m_BaseAddress = baseAddress;
            m_Listener.Prefixes.Add(prefix);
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

        public void Start()
        {
            m_Listener.Start();
            Task.Run(() =>
            {
                while (true)
                {
                    HttpListenerContext context = m_Listener.GetContext();
                    Task.Run(() => Answer(context));
                }
            });
        }

        // GET .../RiskAssessmentFiles/<token>.pdf answers the PDF written for the token, <token>.html
        // the page of the assessment opened under the token.
        private void Answer(HttpListenerContext context)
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
