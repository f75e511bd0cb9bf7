// Stand-in back-end (see Program.cs): the flight-plan validation service (NM/IFPS). It checks the ICAO
// flight-plan message it receives, from the message itself: the form of items 7, 8, 9, 10, 13, 15, 16
// and 18, the cruising speed and level, and how the route joins points, airways and DCT. An unknown
// account is an input error. A flight log is written as the items of such a message (item 7 is its
// callsign, else its tail number; its equipment, which a log does not carry, is not checked). Each validation is kept in data/records/flightplanvalidations.txt.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using System.Text.RegularExpressions;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class FlightPlanValidationStandIn : IFlightPlanValidationAndRouteAssistance
    {
        private static readonly Regex s_Point = new Regex(@"^([A-Z]{2,5}|[A-Z]{2,5}\d[A-Z]|\d{2}[NS]\d{3}[EW]|\d{4}[NS]\d{5}[EW])$");
        private static readonly Regex s_Airway = new Regex(@"^[A-Z]{1,2}\d{1,4}[A-Z]?$");
        private static readonly Regex s_SpeedLevel = new Regex(@"^(N\d{4}|K\d{4}|M\d{3})(F\d{3}|A\d{3}|S\d{4}|M\d{4}|VFR)$");

        private readonly DataFiles m_Data;

        public FlightPlanValidationStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public clsFlightPlanValidationReply ValidateViaFPLString(string accountName, string fpl)
        {
            var ifpsErrors = new List<IFPSError>();
            var inputErrors = new List<InputValidationError>();
            string message = Regex.Replace((fpl ?? "").Trim().ToUpperInvariant(), @"\s+", " ");

            if (!m_Data.Rows("users").Any(r => string.Equals(r[2], accountName, StringComparison.OrdinalIgnoreCase)))
                inputErrors.Add(new InputValidationError { Code = "ACCOUNT", Category = "INPUT", Description = "Unknown account " + accountName + "." });
            if (!message.StartsWith("(FPL-") || !message.EndsWith(")"))
                inputErrors.Add(new InputValidationError { Code = "MESSAGE", Category = "INPUT", Description = "The text is no ICAO flight plan message: it must start with (FPL- and end with )." });
            else
                CheckItems(message.Substring(1, message.Length - 2).Split('-').Select(f => f.Trim()).ToArray(), ifpsErrors);

            bool valid = !ifpsErrors.Any() && !inputErrors.Any();
            m_Data.Record("flightplanvalidations", accountName, valid ? "VALID" : "INVALID", message);
            return new clsFlightPlanValidationReply { IsValid = valid, IfpsErrors = ifpsErrors.ToArray(), InputValidationErrors = inputErrors.ToArray() };
        }

        public clsFlightPlanValidationReply ValidateViaFlightLog(EDTOFlightLog flightLog)
        {
            var spec = flightLog?.FlightSpecification;
            string account = spec?.User?.Account?.AccountName;
            var inputErrors = new List<InputValidationError>();
            if (string.IsNullOrWhiteSpace(spec?.FlightRoute?.ATCRoute))
                inputErrors.Add(new InputValidationError { Code = "ROUTE", Category = "INPUT", Description = "The flight log has no ATC route." });
            if (spec == null || spec.DepartureTime == default(DateTime))
                inputErrors.Add(new InputValidationError { Code = "EOBT", Category = "INPUT", Description = "The flight log has no departure time." });
            if (inputErrors.Any())
                return new clsFlightPlanValidationReply { IsValid = false, IfpsErrors = new IFPSError[0], InputValidationErrors = inputErrors.ToArray() };

            var data = spec.ATCData ?? new EDTOFlightATCData();
            var type = spec.Aircraft?.AircraftTypeSpecification?.AircraftType;
            double minutes = flightLog.FlightTimes?.ActualTime?.Value ?? 0;
            if (flightLog.FlightTimes?.ActualTime?.Unit == TimeUnit.Hours) minutes *= 60;
            if (flightLog.FlightTimes?.ActualTime?.Unit == TimeUnit.Seconds) minutes /= 60;
            int level = spec.FlightRoute.FlightLevel > 0 ? spec.FlightRoute.FlightLevel : spec.Flightlevel;
            // The ICAO form (116) sends the route with its cruising speed and level in front.
            string route = spec.FlightRoute.ATCRoute.Trim().ToUpperInvariant();
            var item18 = data.ATCOtherItemFieldList?.ATCOtherItemFields?.Where(f => !string.IsNullOrEmpty(f.Text)).Select(f => f.Key + "/" + f.Text).ToList();
            string[] items =
            {
                "FPL",
                (string.IsNullOrWhiteSpace(spec.ATCCallsign) ? spec.Aircraft?.AircraftTailNumber ?? string.Empty : spec.ATCCallsign).Replace("-", string.Empty).ToUpperInvariant(),
                "IVYZ"[(int)data.FlightRules].ToString() + "SNGMXXX"[(int)data.ATCFlightType],
                type?.AircraftICAOId + "/" + "LMHJ"[(int)(type?.WakeTurbulenceCategory ?? EDTOAircraftWakeTurbulenceCategory.Medium)],
                null,
                spec.DepartureAirport?.Identifier + spec.DepartureTime.ToString("HHmm", CultureInfo.InvariantCulture),
                s_SpeedLevel.IsMatch(route.Split(' ')[0]) ? route
                    : string.Format(CultureInfo.InvariantCulture, "N{0:0000}F{1:000} {2}", spec.Aircraft?.TrueAirSpeed?.Value ?? 0, level, route),
                spec.DestinationAirport?.Identifier + ((int)minutes / 60).ToString("00") + ((int)minutes % 60).ToString("00"),
                item18 != null && item18.Any() ? string.Join(" ", item18).ToUpperInvariant() : "0"
            };
            var ifpsErrors = new List<IFPSError>();
            if (!m_Data.Rows("users").Any(r => string.Equals(r[2], account, StringComparison.OrdinalIgnoreCase)))
                inputErrors.Add(new InputValidationError { Code = "ACCOUNT", Category = "INPUT", Description = "Unknown account " + account + "." });
            CheckItems(items, ifpsErrors);
            bool valid = !ifpsErrors.Any() && !inputErrors.Any();
            m_Data.Record("flightplanvalidations", account, valid ? "VALID" : "INVALID", string.Join("-", items.Where(i => i != null)));
            return new clsFlightPlanValidationReply { IsValid = valid, IfpsErrors = ifpsErrors.ToArray(), InputValidationErrors = inputErrors.ToArray() };
        }

        private static void CheckItems(string[] items, List<IFPSError> errors)
        {
            Action<string, string> error = (code, text) => errors.Add(new IFPSError { Code = code, Category = "SYNTAX", Description = text });
            // FPL, items 7, 8, 9, 10, 13, 15, 16 and 18.
            if (items.Length != 9)
            {
                error("SYN100", "The message has " + (items.Length - 1) + " items instead of 8 (items 7, 8, 9, 10, 13, 15, 16 and 18).");
                return;
            }
            if (!Regex.IsMatch(items[1], @"^[A-Z0-9]{2,7}$"))
                error("SYN107", "Item 7: invalid aircraft identification " + items[1] + ".");
            if (!Regex.IsMatch(items[2], @"^[IVYZ][SNGMX]$"))
                error("SYN108", "Item 8: invalid flight rules and type of flight " + items[2] + ".");
            if (!Regex.IsMatch(items[3], @"^(\d{1,2})?[A-Z][A-Z0-9]{1,3}/[LMHJ]$"))
                error("SYN109", "Item 9: invalid aircraft type and wake turbulence category " + items[3] + ".");
            if (items[4] != null && !Regex.IsMatch(items[4], @"^[A-Z0-9]+/[A-Z0-9]+$"))
                error("SYN110", "Item 10: invalid equipment and SSR " + items[4] + ".");
            if (!Regex.IsMatch(items[5], @"^[A-Z]{4}\d{4}$") || !IsTime(items[5].Substring(4)))
                error("SYN113", "Item 13: invalid departure aerodrome and time " + items[5] + ".");
            CheckRoute(items[6], error);
            var item16 = items[7].Split(' ');
            if (!Regex.IsMatch(item16[0], @"^[A-Z]{4}\d{4}$") || !IsTime(item16[0].Substring(4)) || item16.Length > 3
                || item16.Skip(1).Any(a => !Regex.IsMatch(a, @"^[A-Z]{4}$")))
                error("SYN116", "Item 16: invalid destination aerodrome, total EET and alternates " + items[7] + ".");
            if (items[8] != "0")
            {
                foreach (var field in Regex.Split(items[8], @" (?=[A-Z]+/)"))
                {
                    var match = Regex.Match(field, @"^([A-Z]+)/(.+)$");
                    if (!match.Success)
                        error("SYN118", "Item 18: invalid field " + field + ".");
                    else if (match.Groups[1].Value == "DOF" && !DateTime.TryParseExact(match.Groups[2].Value, "yyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out _))
                        error("SYN118", "Item 18: invalid date of flight " + match.Groups[2].Value + ".");
                }
            }
        }

        /// <summary>
        /// Item 15: the cruising speed and level, then points, airways and DCT; an airway joins two
        /// points, so it stands neither at an end nor next to another airway or DCT.
        /// </summary>
        private static void CheckRoute(string item15, Action<string, string> error)
        {
            var tokens = item15.Split(' ');
            var speedLevel = s_SpeedLevel.Match(tokens[0]);
            if (!speedLevel.Success)
            {
                error("SYN115", "Item 15: invalid cruising speed and level " + tokens[0] + ".");
                return;
            }
            string level = speedLevel.Groups[2].Value;
            if (level.StartsWith("F") && (int.Parse(level.Substring(1)) < 10 || int.Parse(level.Substring(1)) > 600))
                error("PROF193", "Item 15: requested flight level " + level + " is outside F010 to F600.");

            var kinds = new List<string>();
            foreach (var token in tokens.Skip(1))
            {
                // A point may carry a change of speed and level ("ABC/N0450F350").
                string element = token.Split('/')[0];
                if (token.Contains("/") && !s_SpeedLevel.IsMatch(token.Substring(token.IndexOf('/') + 1)))
                    error("SYN115", "Item 15: invalid change of speed and level " + token + ".");
                if (element == "DCT")
                    kinds.Add("DCT");
                else if (element == "IFR" || element == "VFR")
                    kinds.Add("RULES");
                else if (s_Point.IsMatch(element))
                    kinds.Add("POINT");
                else if (s_Airway.IsMatch(element))
                    kinds.Add("AIRWAY");
                else
                {
                    error("SYN115", "Item 15: " + token + " is no point, airway or DCT.");
                    kinds.Add("POINT");
                }
            }
            var route = kinds.Where(k => k != "RULES").ToList();
            for (int i = 0; i < route.Count; i++)
            {
                if (route[i] == "POINT")
                    continue;
                bool atEnd = i == 0 || i == route.Count - 1;
                if (route[i] == "AIRWAY" && (atEnd || route[i - 1] != "POINT" || route[i + 1] != "POINT"))
                    error("ROUTE49", "Item 15: the airway " + tokens.Skip(1).Where(t => t != "IFR" && t != "VFR").ElementAt(i) + " must join two points.");
                if (route[i] == "DCT" && (atEnd || route[i - 1] != "POINT" || route[i + 1] != "POINT"))
                    error("ROUTE50", "Item 15: DCT must stand between two points.");
            }
        }

        private static bool IsTime(string hhmm)
        {
            return int.Parse(hhmm.Substring(0, 2)) < 24 && int.Parse(hhmm.Substring(2, 2)) < 60;
        }
    }
}
