// Stand-in back-end (see Program.cs): the AMEXSY flight-plan filing. A flight plan sent field by field is checked
// for the items an ICAO FPL message needs (aircraft id, flight rules and type, aircraft type and wake category,
// departure and time, speed, level and route, destination and EET, AFTN addresses of eight letters), written as
// that message and filed for the user's account: the plan is kept in records/amexsy_flightplans.txt (the columns of
// data/amexsy_flightplans.txt; a plan to the validation address EUCHZMFV alone is a test) and the message sent to
// the addresses in records/amexsy_messages.txt, so both show in the account's flight list and history.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace ASWebServicesStandIn
{
    public partial class AMEXSYStandIn
    {
        public UploadFPLResult UploadAndSendFPL(string userName, string password, Guid gufi, FPL fpl)
        {
            string ppsName = Account(userName, password);
            var errors = new List<string>();
            string Need(string value, string pattern, string item)
            {
                value = (value ?? string.Empty).Trim().ToUpperInvariant();
                if (!Regex.IsMatch(value, "^(" + pattern + ")$"))
                    errors.Add(item + " '" + value + "' is not valid.");
                return value;
            }
            string id = Need(fpl.ATCID, "[A-Z0-9]{2,7}", "Item 7");
            string rules = Need(fpl.ATCRule, "[IVYZ]", "Item 8 flight rules");
            string type = Need(fpl.ATCType, "[SNGMX]", "Item 8 type of flight");
            string num = (fpl.ATCNum ?? string.Empty).Trim();
            string toa = Need(fpl.ATCTOA, "[A-Z0-9]{2,4}", "Item 9 aircraft type");
            string wake = Need(fpl.ATCWake, "[LMHJ]", "Item 9 wake turbulence category");
            string dep = Need(fpl.ATCDep, "[A-Z]{4}", "Item 13 departure");
            string time = Need(fpl.ATCTime, "([01][0-9]|2[0-3])[0-5][0-9]", "Item 13 time");
            string speed = Need(fpl.ATCSpeed, "N[0-9]{4}|K[0-9]{4}|M[0-9]{3}", "Item 15 speed");
            string level = Need(fpl.ATCFL, "F[0-9]{3}|A[0-9]{3}|S[0-9]{4}|M[0-9]{4}|VFR", "Item 15 level");
            string route = Regex.Replace((fpl.ATCRoute ?? string.Empty).Trim().ToUpperInvariant(), @"\s+", " ");
            if (route.Length == 0)
                errors.Add("Item 15 has no route.");
            string dest = Need(fpl.ATCDest, "[A-Z]{4}", "Item 16 destination");
            string eet = Need(fpl.ATCEET, "[0-9]{4}", "Item 16 total EET");
            string[] addresses = (fpl.ATCAddr ?? string.Empty).ToUpperInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (addresses.Length == 0 || addresses.Any(a => !Regex.IsMatch(a, "^[A-Z]{8}$")))
                errors.Add("The AFTN addresses '" + fpl.ATCAddr + "' are not valid.");
            DateTime schedule;
            if (!DateTime.TryParseExact(fpl.SchTimeDep ?? string.Empty, "yyyyMMddHHmm", CultureInfo.InvariantCulture, DateTimeStyles.None, out schedule))
                errors.Add("The scheduled departure '" + fpl.SchTimeDep + "' is not valid.");
            if (errors.Any())
                return new UploadFPLResult { Success = false, ErrorMessage = string.Join(" ", errors) };

            string item9 = (num.Length > 0 && num != "1" ? num : string.Empty) + toa + "/" + wake;
            string item10 = (fpl.ATCEqui ?? string.Empty).Trim() + "/" + (fpl.ATCSSR ?? string.Empty).Trim();
            string alternates = string.Join(" ", new[] { fpl.ATCAlt1, fpl.ATCAlt2 }.Where(a => !string.IsNullOrWhiteSpace(a)).Select(a => a.Trim().ToUpperInvariant()));
            string item18 = string.IsNullOrWhiteSpace(fpl.ATCInfo) ? "0" : Regex.Replace(fpl.ATCInfo.Trim().ToUpperInvariant(), @"\s+", " ");
            string message = "(FPL-" + id + "-" + rules + type + "\n-" + item9 + "-" + item10 + "\n-" + dep + time + "\n-" + speed + level + " " + route
                + "\n-" + dest + eet + (alternates.Length > 0 ? " " + alternates : string.Empty) + "\n-" + item18 + ")";
            bool test = addresses.All(a => a == "EUCHZMFV");

            lock (m_Lock)
            {
                int fplId = FlightPlans().Select(f => f.Id).DefaultIfEmpty(0).Max() + 1;
                int messageId = Messages().Select(m => m.Id).DefaultIfEmpty(0).Max() + 1;
                m_Data.Record("amexsy_flightplans", fplId, ppsName, id, dep, dest, schedule.ToString("yyMMdd", CultureInfo.InvariantCulture), time,
                    string.Join(" ", addresses), route.Replace(";", ","), test, schedule.ToString("yyyyMMddHHmm", CultureInfo.InvariantCulture));
                m_Data.Record("amexsy_messages", messageId, fplId, "FPL", string.Join(" ", addresses), DateTime.UtcNow.ToString("o"), "OUT", message.Replace(";", ",").Replace("\n", "\\n"));
                return new UploadFPLResult { Success = true, FPLId = fplId, FPLMessage = message.Replace("\n", "\r\n") };
            }
        }
    }
}
