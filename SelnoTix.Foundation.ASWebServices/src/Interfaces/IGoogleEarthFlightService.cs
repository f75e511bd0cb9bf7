using System;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IGoogleEarthFlightServiceFactory
    {
        IGoogleEarthFlightService GetGoogleEarthFlightService();
    }

    public interface IGoogleEarthFlightService : IDisposable
    {
        /// <summary>
        /// KML of the user's account's flights in the air now.
        /// </summary>
        string GetCustomerAirborneFlights(IUser user);

        /// <summary>
        /// KML of the user's account's flights of today (UTC).
        /// </summary>
        string GetCustomerTodayFlights(IUser user);
    }
}
