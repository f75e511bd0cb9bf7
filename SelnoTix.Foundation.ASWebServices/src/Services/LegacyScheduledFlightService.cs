/*
 * Uploads, lists and marks scheduled flights through the legacy client, keyed by a name, and
 * returns each reply as is.
 */
using ASUploadScheduleFlightsLegacy;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Pass-through to the legacy scheduled-flight client.
    /// </summary>
    public class LegacyScheduledFlightService : WebServiceClientOwner<LegacyScheduledFlightClient>, ILegacyScheduledFlightService
    {
        public LegacyScheduledFlightService(LegacyScheduledFlightClient client) : base(client)
        {
        }

        public clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights) => Client.UploadFlights(ppsName, flights);
        /// <summary>
        /// Returns the client's task without awaiting it, so any failure surfaces only when the
        /// caller awaits.
        /// </summary>
        public System.Threading.Tasks.Task<UploadFlightsResponse> UploadFlightsAsync(string ppsName, ArrayOfClsUploadFlight flights) => Client.UploadFlightsAsync(ppsName, flights);
        public clsFlightInfoPPS[] RetrieveLegacyScheduledFlights(string ppsName) => Client.RetrieveLegacyScheduledFlights(ppsName);
        public clsUploadFlight[] GetUploadedFlights(string ppsName) => Client.GetUploadedFlights(ppsName);
        /// <summary>
        /// Sets the autoMan value of one flight, picked by its id, with no credentials.
        /// </summary>
        public void SetAutoMan(int id, string autoMan) => Client.SetAutoMan(id, autoMan);
    }
}
