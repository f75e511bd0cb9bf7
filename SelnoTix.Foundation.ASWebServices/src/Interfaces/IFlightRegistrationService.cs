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

        /// <summary>The user's registered flights in the window, in short.</summary>
        FlightListItem[] GetSlimRegisteredFlights(DateTime from, DateTime to);

        /// <summary>One registered flight of the named PPS by its gufi, or null.</summary>
        RegisteredFlight GetRegisteredFlight(string ppsName, Guid gufi);
    }
}
