// Stand-in back-end (see Program.cs): the AMEXSY flight-plan message service as the message monitor (103) and
// the control-panel settings (102) call it. The flight plans filed for each account are data/amexsy_flightplans.txt
// (id;ppsName;atcId;dep;dest;dof yyMMdd;eobt HHmm;addresses;route;test;schedule yyyyMMddHHmm), the messages
// received for them data/amexsy_messages.txt (id;fplId;type;address;date o;text, "\n" for a line break). It sends
// nothing on: every message a caller sends is kept in records/amexsy_messages.txt and shows in the flight's history,
// new departure times in records/amexsy_eobt.txt, the dispatchers' action marks in records/amexsy_actions.txt.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public partial class AMEXSYStandIn : IAMEXSY
    {
        private readonly DataFiles m_Data;
        private readonly object m_Lock = new object();

        public AMEXSYStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public FPLListItem[] GetPPSUserFPLListWithInterval(string userName, string password, string interval)
        {
            string ppsName = Account(userName, password);
            DateTime now = DateTime.UtcNow, from = DateTime.MinValue, to = DateTime.MaxValue;
            switch ((interval ?? string.Empty).ToUpperInvariant())
            {
                case "": break;
                case "TODAY": from = now.Date; to = from.AddDays(1); break;
                case "TOMORROW": from = now.Date.AddDays(1); to = from.AddDays(1); break;
                default:
                    // "-2H+6H": hours back and ahead of now
                    int split = interval.IndexOfAny(new[] { '+', '-' }, 1);
                    from = now.AddHours(int.Parse(interval.Substring(0, split).TrimEnd('H', 'h'), CultureInfo.InvariantCulture));
                    to = now.AddHours(int.Parse(interval.Substring(split).TrimEnd('H', 'h'), CultureInfo.InvariantCulture));
                    break;
            }
            return FlightPlans().Where(f => f.PPSName == ppsName && Departure(f) >= from && Departure(f) <= to).ToArray();
        }

        public int[] GetPPSUserFPLValidationModeList(string userName, string password)
        {
            string ppsName = Account(userName, password);
            return FlightPlans().Where(f => f.PPSName == ppsName && f.Test).Select(f => f.Id).ToArray();
        }

        public FPLMessage[] GetMsgsForFlight(string userName, string password, int fplId)
        {
            Flight(userName, password, fplId);
            return Messages().Where(m => m.FPL_Id == fplId).OrderBy(m => m.MsgDate).ToArray();
        }

        public FPLMessage[] GetMsgsForArcId(string userName, string password, string arcId, bool archived, DateTime fromDate)
        {
            string ppsName = Account(userName, password);
            var ids = FlightPlans().Where(f => f.PPSName == ppsName && string.Equals(f.ATCId, arcId?.Trim(), StringComparison.OrdinalIgnoreCase)
                                               && (archived || f.ATCDOF >= fromDate.Date)).Select(f => f.Id).ToList();
            return Messages().Where(m => ids.Contains(m.FPL_Id)).OrderBy(m => m.MsgDate).ToArray();
        }

        public string[] GetTestAddressList() => Addresses("TEST");

        public string[] GetATCUnitAddressList() => Addresses("ATCUNIT");

        public string GetAllOutgoingFPLAddressesForFlight(string userName, string password, int fplId)
        {
            var plan = Flight(userName, password, fplId);
            var addresses = Messages().Where(m => m.FPL_Id == fplId && m.Outgoing && m.Type == "FPL")
                                      .SelectMany(m => (m.Address ?? string.Empty).Split(' ')).Where(a => a.Length > 0).Distinct().ToList();
            return addresses.Count > 0 ? string.Join(" ", addresses) : plan.ATCAddr;
        }

        public string[] GetAddressGroupList(string userName, string password, string addresses)
        {
            Account(userName, password);
            var groups = m_Data.Rows("amexsy_addressgroups");
            return (addresses ?? string.Empty).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(a => a + "," + (groups.FirstOrDefault(g => string.Equals(g[0], a, StringComparison.OrdinalIgnoreCase))?[1] ?? string.Empty)).ToArray();
        }

        public bool SendTo(string userName, string password, string addresses, string text, int fplId)
        {
            Flight(userName, password, fplId);
            if (string.IsNullOrWhiteSpace(addresses) || string.IsNullOrWhiteSpace(text))
                return false;
            lock (m_Lock)
            {
                int id = Messages().Select(m => m.Id).DefaultIfEmpty(0).Max() + 1;
                string type = text.TrimStart().TrimStart('(');
                type = type.Length >= 3 ? type.Substring(0, 3).ToUpperInvariant() : type;
                m_Data.Record("amexsy_messages", id, fplId, type, addresses.Trim(), DateTime.UtcNow.ToString("o"), "OUT", text.Replace("\r", "").Replace("\n", "\\n"));
            }
            return true;
        }

        public string RequestATCCNL(string userName, string password, int fplId)
        {
            var f = Flight(userName, password, fplId);
            return string.Format("(CNL-{0}-{1}{2}-{3}-DOF/{4:yyMMdd})", f.ATCId, f.ATCDep, f.ATCTime, f.ATCDest, f.ATCDOF);
        }

        public string RequestATCDLA(string userName, string password, int fplId, string newTime)
        {
            var f = Flight(userName, password, fplId);
            return string.Format("(DLA-{0}-{1}{2}-{3}-DOF/{4:yyMMdd})", f.ATCId, f.ATCDep, newTime, f.ATCDest, f.ATCDOF);
        }

        public void UpdateEOBT(string userName, string password, int fplId, string newEOBT, int dayAdd)
        {
            Flight(userName, password, fplId);
            m_Data.Record("amexsy_eobt", fplId, newEOBT, dayAdd);
        }

        /// <summary>The stand-in keeps every message it is sent at once; none waits to go out.</summary>
        public bool ExistsPendingMessage(int fplId) => false;

        public void SaveFPLItemAction(string userName, string password, int fplId, int actionNeeded, string action)
        {
            Flight(userName, password, fplId);
            m_Data.Record("amexsy_actions", fplId, actionNeeded, (action ?? string.Empty).Replace(";", ","));
        }

        public string GetAMEXSYMsgTypeHelp(string msgType)
        {
            return m_Data.Value("amexsy_msgtypes", (msgType ?? string.Empty).Trim().ToUpperInvariant())?.Replace("\\n", "\n") ?? "No help for message type " + msgType + ".";
        }

        public CBFlightLog[] GetCBFlightLogsNotFiled(string userName, string password)
        {
            string ppsName = Account(userName, password);
            var disregarded = m_Data.Records("amexsy_cbdisregard").GroupBy(r => r[0]).ToDictionary(g => g.Key, g => bool.Parse(g.Last()[1]));
            return m_Data.Rows("amexsy_cbflights").Where(r => r[1] == ppsName)
                .Select(r => new CBFlightLog
                {
                    Id = int.Parse(r[0]), PPSName = r[1], FlightLogId = int.Parse(r[2]), FlightId = r[3], Dep = r[4], Dest = r[5],
                    SchTimeDep = DateTime.ParseExact(r[6], "yyyyMMddHHmm", CultureInfo.InvariantCulture),
                    Disregard = disregarded.TryGetValue(r[0], out bool d) && d
                })
                .Where(c => !c.Disregard).ToArray();
        }

        public void SetCBFlightLogNotFiledDisregard(string userName, string password, int cbId, bool disregard)
        {
            Account(userName, password);
            m_Data.Record("amexsy_cbdisregard", cbId, disregard);
        }

        private string Account(string userName, string password)
        {
            return (m_Data.User(userName, password) ?? throw new FaultException("Unknown user name or wrong password."))[2];
        }

        private FPLListItem Flight(string userName, string password, int fplId)
        {
            string ppsName = Account(userName, password);
            return FlightPlans().FirstOrDefault(f => f.Id == fplId && f.PPSName == ppsName) ?? throw new FaultException("No flight plan " + fplId + " for " + ppsName + ".");
        }

        private static DateTime Departure(FPLListItem f) => f.ATCDOF.AddHours(int.Parse(f.ATCTime.Substring(0, 2))).AddMinutes(int.Parse(f.ATCTime.Substring(2, 2)));

        private string[] Addresses(string kind) => m_Data.Rows("amexsy_addresses").Where(r => r[0] == kind).Select(r => r[1]).ToArray();

        private List<FPLListItem> FlightPlans()
        {
            var messages = Messages();
            var eobts = m_Data.Records("amexsy_eobt");
            var actions = m_Data.Records("amexsy_actions");
            return m_Data.Rows("amexsy_flightplans").Concat(m_Data.Records("amexsy_flightplans")).Select(r =>
            {
                int id = int.Parse(r[0]);
                var plan = new FPLListItem
                {
                    Id = id, PPSName = r[1], ATCId = r[2], ATCDep = r[3], ATCDest = r[4], FLTNumber = r[2],
                    ATCDOF = DateTime.ParseExact(r[5], "yyMMdd", CultureInfo.InvariantCulture), ATCTime = r[6], ATCAddr = r[7], ATCRoute = r[8],
                    Test = bool.Parse(r[9]), SchTimeDep = r[10], Action = string.Empty
                };
                var eobt = eobts.LastOrDefault(e => e[0] == r[0]);
                if (eobt != null)
                {
                    plan.ATCTime = eobt[1];
                    plan.ATCDOF = plan.ATCDOF.AddDays(int.Parse(eobt[2]));
                }
                var action = actions.LastOrDefault(a => a[0] == r[0]);
                if (action != null)
                {
                    plan.ActionNeeded = int.Parse(action[1]);
                    plan.Action = action[2];
                }
                var last = messages.Where(m => m.FPL_Id == id).OrderBy(m => m.MsgDate).LastOrDefault();
                plan.Cancelled = messages.Any(m => m.FPL_Id == id && m.Outgoing && m.Type == "CNL");
                plan.StatusString = plan.Cancelled ? "CNL" : last?.Type ?? string.Empty;
                return plan;
            }).ToList();
        }

        private List<FPLMessage> Messages()
        {
            return m_Data.Rows("amexsy_messages").Select(r => Message(r, false)).Concat(m_Data.Records("amexsy_messages").Select(r => Message(r, true))).ToList();
        }

        // id;fplId;type;address;date;[OUT;]text
        private static FPLMessage Message(string[] r, bool sent)
        {
            return new FPLMessage
            {
                Id = int.Parse(r[0]), FPL_Id = int.Parse(r[1]), Type = r[2], OrigType = r[2], Address = r[3], UnitName = r[3],
                MsgDate = DateTime.Parse(r[4], CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal),
                Outgoing = sent || r[5] == "OUT", Text = string.Join(";", r.Skip(6)).Replace("\\n", "\r\n")
            };
        }
    }
}
