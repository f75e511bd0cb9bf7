using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IFlightRegistrationServiceFactory
    {
        /// <summary>A client of the flight registration service that asks for the given user's account.</summary>
        IFlightRegistrationService GetFlightRegistrationService(IUser user);
    }

    public interface IFlightRegistrationService : IDisposable
    {
        /// <summary>The flights registered for the user's account with a departure in the window.</summary>
        RegisteredFlight[] GetRegisteredFlights(DateTime from, DateTime to);
    }
}
