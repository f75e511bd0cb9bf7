// Stand-in back-end (see Program.cs): what the shell's flight list (111) asks of the
// PPS-to-crew-briefing and legacy scheduled-flight services. Route optimization's code lists
// (units, status, result, KPI types, triggers) come from data/routeoptimization.txt, the optimized
// routes of each account's flight logs from data/optimizedroutes.txt; the dispatch flags callers set
// are kept in data/records/cbautoman.txt (by flight log id) and data/records/automan.txt (by
// uploaded flight id).
using System;
using System.Globalization;
using System.Linq;
using System.ServiceModel;
using ASUploadScheduleFlightsLegacy;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;

namespace ASWebServicesStandIn
{
    public partial class PPSToCrewBriefingStandIn
    {
        public RouteOptimizationUnit[] GetRouteOptimizationUnits()
            => Codes("unit").Select(r => new RouteOptimizationUnit { Id = int.Parse(r[1]), Name = r[2] }).ToArray();

        public RouteOptimizationStatusCode[] GetRouteOptimizationStatusCodes()
            => Codes("status").Select(r => new RouteOptimizationStatusCode { Id = int.Parse(r[1]), Description = r[2] }).ToArray();

        public RouteOptimizationResultCode[] GetRouteOptimizationResultCodes()
            => Codes("result").Select(r => new RouteOptimizationResultCode { Id = int.Parse(r[1]), Description = r[2] }).ToArray();

        /// <summary>The optimized routes of the account's flight logs; the user must belong to the account.</summary>
        public OptimizedRoute[] GetOptimizedRoutesList(string accountName, string userName, string password)
        {
            if (!string.Equals(m_Data.User(userName, password)?[2], accountName, StringComparison.OrdinalIgnoreCase))
                throw new FaultException("Unknown user name or wrong password for the account '" + accountName + "'.");
            // a route's id (OPS_ID) is its row's number in the file
            return m_Data.Rows("optimizedroutes").Select((r, i) => new { r, id = i + 1 }).Where(x => string.Equals(x.r[0], accountName, StringComparison.OrdinalIgnoreCase)).Select(x => Route(x.r, x.id)).ToArray();
        }

        public OptimizedRoute GetOptimizedRoute(string accountName, string userName, string password, int flightLogId)
            => GetOptimizedRoutesList(accountName, userName, password).FirstOrDefault(r => r.FlightLogId == flightLogId);

        public void SetCBAUTOMAN(int flightLogId, string autoMan) => m_Data.Record("cbautoman", flightLogId, autoMan);

        private System.Collections.Generic.IEnumerable<string[]> Codes(string kind) => m_Data.Rows("routeoptimization").Where(r => r[0] == kind);

        // account;flight log id;status id;result id;trigger id;ATC route;KPIs (type id:new value:original value:unit id, comma-separated)
        private OptimizedRoute Route(string[] r, int id)
        {
            var units = GetRouteOptimizationUnits();
            var kpiTypes = Codes("kpi").Select(c => new RouteOptimizationKPIType { Id = int.Parse(c[1]), Description = c[2] }).ToArray();
            return new OptimizedRoute
            {
                Id = id,
                FlightLogId = int.Parse(r[1]),
                Status = GetRouteOptimizationStatusCodes().FirstOrDefault(s => s.Id == int.Parse(r[2])),
                Result = GetRouteOptimizationResultCodes().FirstOrDefault(s => s.Id == int.Parse(r[3])),
                Trigger = Codes("trigger").Where(c => c[1] == r[4]).Select(c => new RouteOptimizationTrigger { Id = int.Parse(c[1]), Description = c[2] }).FirstOrDefault(),
                ATCRoute = r[5],
                KPIValues = r[6].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(k => k.Split(':')).Select(k => new RouteOptimizationKPIValue
                {
                    KPIType = kpiTypes.FirstOrDefault(t => t.Id == int.Parse(k[0])),
                    Value = double.Parse(k[1], CultureInfo.InvariantCulture),
                    OriginalValue = double.Parse(k[2], CultureInfo.InvariantCulture),
                    Unit = units.FirstOrDefault(u => u.Id == int.Parse(k[3]))
                }).ToArray()
            };
        }
    }

    public partial class LegacyScheduledFlightStandIn
    {
        /// <summary>The account's uploaded flights with their id, unique id and last dispatch flag (AUTO until one is set).</summary>
        public clsUploadFlight[] GetUploadedFlights(string ppsName)
        {
            var flags = m_Data.Records("automan");
            return Uploaded(m_Data, ppsName).Select(f => new clsUploadFlight
            {
                ID = f.Id, UniqueID = f.Gufi.ToString(), PPSNAME = f.Row[0], FLT = f.Row[1], ATCCallsign = f.Row[1], ACFT = f.Row[2], DEP = f.Row[3], DEST = f.Row[4],
                ALT1 = f.Row[5], ALT2 = f.Row[6], STD = f.Std, STA = f.Sta, PAX = int.Parse(f.Row[9]), CARGO = int.Parse(f.Row[10]), FL = f.Row[11],
                CMD = f.Row[12], COP = f.Row[13], CA1 = f.Row[14], CA2 = f.Row[15], RefNumber = f.Row[16],
                AUTOMAN = flags.LastOrDefault(a => a[0] == f.Id.ToString())?[1] ?? "AUTO"
            }).ToArray();
        }

        public void SetAutoMan(int id, string autoMan)
        {
            if (id < 1 || id > m_Data.Records("scheduledflights").Count)
                throw new FaultException("No uploaded flight has the id " + id + ".");
            m_Data.Record("automan", id, autoMan);
        }
    }
}
