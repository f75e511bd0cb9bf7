// Stand-in back-end (see Program.cs): the PPS-to-crew-briefing weather feeds (with its password
// check, FMS upload counters, user info and e-mails, kept in data/records/, and its version), the route-specific
// charts service and the flight information PDF service. The feeds answer from data/metars.txt,
// tafs.txt and ltas.txt; the charts are drawn from the route the request holds, the NOTAM and
// weather PDFs list, for each airport and FIR of the request, its rows of data/notams.txt or its
// METAR and TAF. The PDFs are written with PdfPig.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using System.Xml.Linq;
using SelnoTix.Foundation.ASWebServices.FlightInfoPDFServiceReference;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;
using SelnoTix.Foundation.ASWebServices.RSChartsServiceReference;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public partial class PPSToCrewBriefingStandIn : IPPSToCrewBriefing
    {
        private readonly DataFiles m_Data;

        public PPSToCrewBriefingStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>
        /// The METAR feed with every character left out that is not printable ASCII or a line break.
        /// </summary>
        public string GetAllMetarsExcludeInvalidChars()
            => new string(Feed("metars").Where(c => c == '\r' || c == '\n' || (c >= ' ' && c <= '~')).ToArray());

        public string GetAllTafs() => Feed("tafs");

        public string GetAllLtas() => Feed("ltas");

        public string ValidatePassword(string userName, string password) => m_Data.User(userName, password)?[2] ?? string.Empty;

        /// <summary>
        /// This back end's version, the stand-in's own assembly version ("major.minor.build"); the user must be
        /// known and belong to the account.
        /// </summary>
        public string GetCBVersion(string accountName, string userName, string password)
        {
            if (!string.Equals(m_Data.User(userName, password)?[2], accountName, StringComparison.OrdinalIgnoreCase))
                throw new FaultException("Unknown user name or wrong password for the account '" + accountName + "'.");
            return typeof(PPSToCrewBriefingStandIn).Assembly.GetName().Version.ToString(3);
        }

        /// <summary>
        /// One more than the account's last number in data/records/fmscounters.txt, from 1 again after
        /// 32767; the user must be known and belong to the account.
        /// </summary>
        public short GetUniqueFspUploadNumberCounter(string accountName, string userName, string password)
        {
            if (!string.Equals(m_Data.User(userName, password)?[2], accountName, StringComparison.OrdinalIgnoreCase))
                throw new FaultException("Unknown user name or wrong password for the account '" + accountName + "'.");
            lock (m_Data)
            {
                var last = m_Data.Records("fmscounters").LastOrDefault(r => string.Equals(r[0], accountName, StringComparison.OrdinalIgnoreCase));
                short next = (short)(last == null || last[1] == short.MaxValue.ToString() ? 1 : short.Parse(last[1]) + 1);
                m_Data.Record("fmscounters", accountName, next);
                return next;
            }
        }

        public void SaveUserInfo(string machineName, string windowsUserName, string operatingSystem)
            => m_Data.Record("userinfo", DateTime.UtcNow.ToString("s"), machineName, windowsUserName, operatingSystem);

        /// <summary>
        /// No mail leaves this machine: a mail of a known user with both addresses is kept, one line
        /// each, in data/records/emails.txt (line breaks as "\n").
        /// </summary>
        public bool SendEmailWithMachineAndAppName(string userName, string password, string toAddress, string returnAddress, string subject, string message, string machineName, string appName)
        {
            if (m_Data.User(userName, password) == null || string.IsNullOrWhiteSpace(toAddress) || string.IsNullOrWhiteSpace(returnAddress))
                return false;
            m_Data.Record("emails", DateTime.UtcNow.ToString("s"), userName, returnAddress, toAddress, subject, (message ?? string.Empty).Replace("\r", string.Empty).Replace("\n", "\\n"), machineName, appName);
            return true;
        }

        /// <summary>
        /// One "ICAO;text" line per station of data/&lt;name&gt;.txt.
        /// </summary>
        private string Feed(string name) => string.Join("\n", m_Data.Rows(name).Select(r => string.Join(";", r)));
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RSChartsStandIn : IRSCharts
    {
        // The ids of the charts each requested type gives.
        private static readonly Dictionary<eChartType, string[]> s_ChartIds = new Dictionary<eChartType, string[]>
        {
            { eChartType.ActualFLChart, new[] { "RS_WT_DEFAULTFL" } },
            { eChartType.HighFLChart, new[] { "RS_WT_HIGHERFL" } },
            { eChartType.LowFLChart, new[] { "RS_WT_LOWERFL" } },
            { eChartType.SWChart, new[] { "RS_SWC_M", "RS_SWC_H" } },
            { eChartType.VerticalChart, new[] { "CS" } },
        };

        private readonly DataFiles m_Data;

        public RSChartsStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public OutputItem[] GetSelectedChartItemList(string userName, string password, string accountId, eChartType[] charts, string recalcRouteXML)
        {
            if (m_Data.User(userName, password) == null)
                throw new FaultException("Unknown user name or wrong password.");
            XElement route = string.IsNullOrEmpty(recalcRouteXML) ? null : XDocument.Parse(recalcRouteXML).Root;
            return charts.SelectMany(c => s_ChartIds[c]).Select(id => Chart(id, route)).ToArray();
        }

        public ChartSet GetDefaultChartSet(string userName, string password, string accountId, eChartType[] charts, string recalcRouteXML)
        {
            var items = GetSelectedChartItemList(userName, password, accountId, charts, recalcRouteXML).Where(i => i.Success).ToList();
            if (items.Count == 0)
                return new ChartSet { Error = "No chart could be made: the request holds no route." };
            return new ChartSet
            {
                Metadata = items.Select(i => i.ItemMetadata).ToArray(),
                Document = PdfMerger.Merge(items.Select(i => i.Content).ToList())
            };
        }

        /// <summary>
        /// A chart of the route's points at the chart's flight level; no route, no chart.
        /// </summary>
        private static OutputItem Chart(string id, XElement route)
        {
            int fl = route == null ? 0 : int.Parse((string)route.Element("FL") ?? "0", CultureInfo.InvariantCulture);
            string level = id == "RS_WT_HIGHERFL" ? (fl + 20).ToString() : id == "RS_WT_LOWERFL" ? (fl - 20).ToString()
                         : id == "RS_SWC_M" ? "100-450" : id == "RS_SWC_H" ? "250-630" : fl.ToString();
            DateTime validFrom = DateTime.UtcNow.Date.AddHours(DateTime.UtcNow.Hour / 6 * 6);
            var metadata = new ProductMetadata { ID = id, Title = id.StartsWith("RS_WT") ? "Wind and temperature FL" + level : id == "CS" ? "Vertical cross section" : "Significant weather FL" + level,
                                                 FlightLevel = level, ValidityStart = validFrom, ValidityEnd = validFrom.AddHours(6) };
            if (route == null)
                return new OutputItem { Success = false, ItemMetadata = metadata };

            var points = route.Element("RoutePoints")?.Elements("RoutePoint").Select(p => (string)p.Element("Ident")) ?? Enumerable.Empty<string>();
            var lines = new[] { metadata.Title, "Flight " + (string)route.Element("ATCIdent"), "Route: " + string.Join(" ", points),
                                "Valid " + validFrom.ToString("yyyy-MM-dd HH:mm") + " to " + metadata.ValidityEnd.ToString("HH:mm") + " UTC" };
            return new OutputItem { Success = true, ItemMetadata = metadata, Content = Pdf.Make(lines, PageSize.A4) };
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class FlightInfoPDFStandIn : IFlightInfoPDF
    {
        private readonly DataFiles m_Data;

        public FlightInfoPDFStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public byte[] GetNOTAMs_AdHocFlight_PDF(string userName, string password, string fltName, string std, string depApt, string destApt, string alternAptICAOs,
            string firICAOs, string minFL, string maxFL, string exopsAltAptICAOs, string adeqAptICAOs, bool hideFIRNOTAMs, bool includeUsDomesticNotams, bool includeUsTFR)
        {
            var lines = Header(userName, password, "NOTAM briefing", fltName, std, minFL, maxFL);
            var notams = m_Data.Rows("notams");
            var codes = Codes(depApt + destApt + alternAptICAOs + exopsAltAptICAOs + adeqAptICAOs);
            if (!hideFIRNOTAMs)
                codes.AddRange(Codes(firICAOs));
            foreach (string code in codes.Distinct())
            {
                lines.Add(code);
                var rows = notams.Where(r => r[0] == code).Select(r => "  " + r[1]).ToList();
                lines.AddRange(rows.Count > 0 ? rows : new List<string> { "  No NOTAMs" });
            }
            return Pdf.Make(lines, PageSize.A4);
        }

        public byte[] GetWX_AdHocFlt_PDF(string userName, string password, string fltName, string std, string depApt, string destApt, string alternAptICAOs,
            string firICAOs, string minFL, string maxFL, bool halfSizePages, string exopsAltAptICAOs, string adeqAptICAOs)
        {
            var lines = Header(userName, password, "Weather briefing", fltName, std, minFL, maxFL);
            var metars = m_Data.Rows("metars");
            var tafs = m_Data.Rows("tafs");
            foreach (string code in Codes(depApt + destApt + alternAptICAOs + exopsAltAptICAOs + adeqAptICAOs).Distinct())
            {
                lines.Add(code);
                lines.Add("  METAR " + (metars.FirstOrDefault(r => r[0] == code)?[1] ?? "not available"));
                lines.Add("  TAF " + (tafs.FirstOrDefault(r => r[0] == code)?[1] ?? "not available"));
            }
            lines.Add("FIRs: " + string.Join(" ", Codes(firICAOs)));
            return Pdf.Make(lines, halfSizePages ? PageSize.A5 : PageSize.A4);
        }

        private List<string> Header(string userName, string password, string title, string fltName, string std, string minFL, string maxFL)
        {
            if (m_Data.User(userName, password) == null)
                throw new FaultException("Unknown user name or wrong password.");
            return new List<string> { title + " " + fltName, "STD " + std + "  FL" + minFL + " to FL" + maxFL };
        }

        /// <summary>
        /// The four-letter ICAO codes that a list written without separators holds.
        /// </summary>
        private static List<string> Codes(string icaoCodes)
        {
            var codes = new List<string>();
            for (int i = 0; i + 4 <= (icaoCodes ?? "").Length; i += 4)
                codes.Add(icaoCodes.Substring(i, 4));
            return codes;
        }
    }

    internal static class Pdf
    {
        /// <summary>
        /// A PDF of the lines in Helvetica, as many pages as they fill; characters other than printable
        /// ASCII are written as '?'.
        /// </summary>
        public static byte[] Make(IEnumerable<string> lines, PageSize size)
        {
            var builder = new PdfDocumentBuilder();
            var font = builder.AddStandard14Font(Standard14Font.Helvetica);
            PdfPageBuilder page = null;
            double y = 0;
            foreach (string line in lines)
            {
                if (page == null || y < 40)
                {
                    page = builder.AddPage(size);
                    y = page.PageSize.Height - 40;
                }
                page.AddText(new string(line.Select(c => c >= ' ' && c <= '~' ? c : '?').ToArray()), 10, new PdfPoint(30, y), font);
                y -= 14;
            }
            if (page == null)
                builder.AddPage(size);
            return builder.Build();
        }
    }
}
