// Stand-in back-end (see Program.cs): the runway-analysis data service, APG's side of runway
// analysis. An account's APG integration is its runway-analysis licence, so the stand-in knows of
// none. A flight's report for one of its airports (departure, destination, alternates) is written
// from the runway-analysis results recorded for the flight (RunwayAnalysisStandIn).
using System;
using System.Linq;
using System.ServiceModel;
using System.Text;
using SelnoTix.Foundation.ASWebServices.RunwayAnalysisDataServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RunwayAnalysisDataStandIn : IRunwayAnalysisData
    {
        private static readonly string[] s_ReportTypes = { "Departure", "Destination", "Alternate1", "Alternate2", "TakeoffAlternate" };
        private readonly DataFiles m_Data;

        public RunwayAnalysisDataStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public bool HasActiveIntegration(RunwayAnalysisDataRequest request)
        {
            return false;
        }

        public byte[] GetFlightReport(RunwayAnalysisDataRequest request)
        {
            string gufi = request.Gufi.ToString();
            int airportField = Array.IndexOf(s_ReportTypes, request.ReportType) + 1;
            string airport = airportField > 0 ? m_Data.Records("rwa-flights").LastOrDefault(r => r[0] == gufi)?[airportField] : null;
            if (string.IsNullOrEmpty(airport))
            {
                return new byte[0];
            }
            var report = new StringBuilder("Runway analysis " + request.ReportType + " " + airport + " flight " + gufi + "\r\n");
            foreach (var r in m_Data.Records("rwa-results").Where(r => r[0] == gufi && r[1] == airport))
            {
                report.AppendFormat("RWY {0} FLAP {1} LIMIT {2}{3}\r\n", r[2], r[3], r[4], r.Length > 7 && r[6].Length > 0 ? " MAX " + r[6] + " " + r[7] : "");
            }
            return Encoding.UTF8.GetBytes(report.ToString());
        }
    }
}
