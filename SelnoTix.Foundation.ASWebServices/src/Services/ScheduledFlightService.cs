/*
 * Uploads an account's scheduled flights through the scheduled-flight client and hands back the
 * client's task of flight changes without awaiting it, so any fault appears when the caller
 * awaits.
 */
using System.Threading.Tasks;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Pass-through to the scheduled-flight client.
    /// </summary>
    public class ScheduledFlightService : WebServiceClientOwner<ScheduledFlightClient>, IScheduledFlightService
    {
        public ScheduledFlightService(ScheduledFlightClient client) : base(client)
        {
        }

        public Task<FlightChanges> UploadScheduledFlightsAsync(string userName, string password, string accountName, Flight[] flights)
            => Client.UploadScheduledFlightsAsync(userName, password, accountName, flights);
    }
}
