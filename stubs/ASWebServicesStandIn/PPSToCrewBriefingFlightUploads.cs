// Stand-in for the crew-briefing back end's flight uploads (PPS-to-crew-briefing service): main logs, recalc/route
// objects, FMS texts, ETOPS data and tray log lines are kept in data/records (flightlogs.txt, recalcroutes.txt,
// fmsuploads.txt, etops.txt, traylogs.txt; line breaks as "\n"). A flight's status tells who downloaded it, from
// data/records/downloads.txt ("<flight guid>;<user>;<time>"). The calls that store answer true.
using System;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;

namespace ASWebServicesStandIn
{
    public partial class PPSToCrewBriefingStandIn
    {
        private static string OneLine(string text) => (text ?? string.Empty).Replace("\r", string.Empty).Replace("\n", "\\n");

        private void CheckUser(string userName, string password)
        {
            if (m_Data.User(userName, password) == null)
                throw new FaultException("Unknown user name or wrong password.");
        }

        /// <summary>The flight log id: the number of main logs kept so far, this one included.</summary>
        public int UploadMainLog(string userName, string password, FlightInfo flightInfo, string mainLog)
        {
            CheckUser(userName, password);
            lock (m_Data)
            {
                int id = m_Data.Records("flightlogs").Count + 1;
                m_Data.Record("flightlogs", id, flightInfo?.GUIDid, flightInfo?.PPSName, userName, OneLine(mainLog));
                return id;
            }
        }

        public bool UploadRecalcRoute(string userName, string password, FlightInfo flightInfo, string recalcRoute)
        {
            CheckUser(userName, password);
            if (string.IsNullOrEmpty(recalcRoute)) return false;
            m_Data.Record("recalcroutes", flightInfo?.GUIDid, flightInfo?.PPSName, OneLine(recalcRoute));
            return true;
        }

        public FlightStatus GetFlightStatus(FlightInfo flightInfo)
        {
            var id = m_Data.Records("flightlogs").LastOrDefault(r => r[1] == flightInfo?.GUIDid.ToString());
            var download = m_Data.Records("downloads").LastOrDefault(r => r[0] == flightInfo?.GUIDid.ToString());
            return new FlightStatus { CBFlightlogId = id == null ? 0 : int.Parse(id[0]), DownloadedByUser = download?[1], DownloadedTime = download?.ElementAtOrDefault(2) };
        }

        /// <summary>Result 1 when the upload is kept; an empty text is refused (Result 0).</summary>
        public UploadFMSResult PPS8UploadFMS(string userName, string password, string uploadType, string flightName, string fmsText)
        {
            if (m_Data.User(userName, password) == null)
                return new UploadFMSResult { Result = 0, ResultDescription = "Unknown user name or wrong password." };
            if (string.IsNullOrEmpty(fmsText))
                return new UploadFMSResult { Result = 0, ResultDescription = "No FMS text." };
            m_Data.Record("fmsuploads", userName, uploadType, flightName, OneLine(fmsText));
            return new UploadFMSResult { Result = 1, ResultDescription = "FMS " + uploadType + " upload of " + flightName + " queued" };
        }

        public bool DeleteEtopsData(Guid flightGuid)
        {
            lock (m_Data)
            {
                var kept = m_Data.Records("etops").Where(r => r[1] != flightGuid.ToString()).ToList();
                System.IO.File.WriteAllLines(m_Data.RecordPath("etops.txt"), kept.Select(r => string.Join(";", r)));
            }
            return true;
        }

        public bool SetEtopsData(int cbFlightlogId, Guid flightGuid, string itemType, string airport, string pointName, string etpName, string lat, string lng, string time, double latitude, double longitude, int distance, int minutes)
        {
            m_Data.Record("etops", cbFlightlogId, flightGuid, itemType, airport, pointName, etpName, lat, lng, time, latitude, longitude, distance, minutes);
            return true;
        }

        public bool UploadTrayLog(string account, string user, DateTime uploaded, string aircraft, string aircraftType, string tail, int mtow, string route, string departure, string destination, string aircraftInUse, string departureTime, string cycle, string appVersion, int counter, string uploadInfo)
        {
            m_Data.Record("traylogs", account, user, aircraft, aircraftType, tail, mtow, route, departure, destination, departureTime, cycle, appVersion, counter);
            return true;
        }
    }
}
