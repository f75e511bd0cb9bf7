/*
 * Returns the client's scheduled flights for a from/to range. A null user or account is read with
 * ?. and sends null credentials rather than throwing.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Asks the scheduled-flight service under the user's account, name and password.
    /// </summary>
    public class RetrieveScheduledFlightService : WebServiceClientOwner<RetrieveScheduledFlightClient>, IRetrieveScheduledFlightService
    {
        public RetrieveScheduledFlightService(RetrieveScheduledFlightClient client) : base(client)
        {
        }

        public ScheduledFlightCollection GetScheduledFlights(IUser user, DateTime from, DateTime to)
            => Client.GetScheduledFlights(user?.CurrentAccount?.Name, user?.UserNameString, user?.Password, from, to);
    }
}
