/*
 * Reads registered flights for the user given at construction. That user is stored once, and its
 * account name, user name and password go ahead of each call's own arguments.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Asks the flight registration service under the user's account, name and password.
    /// </summary>
    public class FlightRegistrationService : WebServiceClientOwner<FlightRegistrationClient>, IFlightRegistrationService
    {
        /// <summary>
        /// May be null: every read uses ?., so a null user or account sends null credentials rather
        /// than throwing.
        /// </summary>
        private readonly IUser m_User;

        public FlightRegistrationService(FlightRegistrationClient client, IUser user) : base(client)
        {
            m_User = user;
        }

        /// <summary>
        /// A null reply becomes an empty array, so callers of this method can enumerate it without
        /// a check; the other two methods return the client's reply as is.
        /// </summary>
        public RegisteredFlight[] GetRegisteredFlights(DateTime from, DateTime to)
            => Client.GetRegisteredFlights(m_User?.CurrentAccount?.Name, m_User?.UserNameString, m_User?.Password, from, to) ?? new RegisteredFlight[0];

        public FlightListItem[] GetSlimRegisteredFlights(DateTime from, DateTime to)
            => Client.GetSlimRegisteredFlights(m_User?.CurrentAccount?.Name, m_User?.UserNameString, m_User?.Password, from, to);

        public RegisteredFlight GetRegisteredFlight(string ppsName, Guid gufi)
            => Client.GetRegisteredFlight(m_User?.CurrentAccount?.Name, m_User?.UserNameString, m_User?.Password, ppsName, gufi);
    }
}
