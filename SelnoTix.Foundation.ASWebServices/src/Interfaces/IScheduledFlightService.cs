using System;
using System.Threading.Tasks;
using SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IScheduledFlightServiceFactory
    {
        IScheduledFlightService GetScheduledFlightService();
    }

    public interface IScheduledFlightService : IDisposable
    {
        /// <summary>Adds the flights to the account's flight list; the user must belong to the account.</summary>
        Task<FlightChanges> UploadScheduledFlightsAsync(string userName, string password, string accountName, Flight[] flights);
    }
}
