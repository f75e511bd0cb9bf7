// Stand-in back-end (see Program.cs): the legacy scheduled-flight service. It takes an airline's
// schedule for a known PPS name (users.txt) and keeps each flight it received, one line each, in
// data/records/scheduledflights.txt.
using System.Linq;
using System.ServiceModel;
using ASUploadScheduleFlightsLegacy;
using SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class LegacyScheduledFlightStandIn : ILegacyScheduledFlight
    {
        private readonly DataFiles m_Data;

        public LegacyScheduledFlightStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights)
        {
            if (!m_Data.Rows("users").Any(r => string.Equals(r[2], ppsName, System.StringComparison.OrdinalIgnoreCase)))
                return new clsResponse { SUCCEED = false, ERRORMESSAGE = "Unknown PPS name '" + ppsName + "'." };

            var incomplete = flights.FirstOrDefault(f => string.IsNullOrEmpty(f.FLT) || string.IsNullOrEmpty(f.DEP) || string.IsNullOrEmpty(f.DEST));
            if (incomplete != null)
                return new clsResponse { SUCCEED = false, ERRORMESSAGE = "Flight " + incomplete.FLT + " lacks its flight number, departure or destination." };

            foreach (var f in flights)
                m_Data.Record("scheduledflights", ppsName, f.FLT, f.ACFT, f.DEP, f.DEST, f.ALT1, f.ALT2, f.STD.ToString("s"), f.STA.ToString("s"),
                              f.PAX, f.CARGO, f.FL, f.CMD, f.COP, f.CA1, f.CA2, f.RefNumber);
            return new clsResponse { SUCCEED = true, ERRORMESSAGE = string.Empty };
        }
    }
}
