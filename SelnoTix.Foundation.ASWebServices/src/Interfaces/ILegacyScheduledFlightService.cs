/*
 * Declares the legacy scheduled-flight client and its factory. Through it, flights for a PPS name
 * are uploaded, the retrieved and uploaded flights are read back, and an auto/manual value is set
 * by id.
 */
using System;
using ASUploadScheduleFlightsLegacy;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface ILegacyScheduledFlightServiceFactory
    {
        ILegacyScheduledFlightService GetLegacyScheduledFlightService();
    }

    public interface ILegacyScheduledFlightService : IDisposable
    {
        clsResponse UploadFlights(string ppsName, ArrayOfClsUploadFlight flights);
        /// <summary>
        /// The Task form yields the generated UploadFlightsResponse wrapper rather than
        /// clsResponse.
        /// </summary>
        System.Threading.Tasks.Task<LegacyScheduledFlightServiceReference.UploadFlightsResponse> UploadFlightsAsync(string ppsName, ArrayOfClsUploadFlight flights);
        LegacyScheduledFlightServiceReference.clsFlightInfoPPS[] RetrieveLegacyScheduledFlights(string ppsName);
        clsUploadFlight[] GetUploadedFlights(string ppsName);
        void SetAutoMan(int id, string autoMan);
    }
}
