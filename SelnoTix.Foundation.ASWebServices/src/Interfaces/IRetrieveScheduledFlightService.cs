using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IRetrieveScheduledFlightServiceFactory
    {
        IRetrieveScheduledFlightService GetRetrieveScheduledFlightService();
    }

    public interface IRetrieveScheduledFlightService : IDisposable
    {
        /// <summary>The flights scheduled for the user's account with a departure in the window.</summary>
        ScheduledFlightCollection GetScheduledFlights(IUser user, DateTime from, DateTime to);
    }
}
