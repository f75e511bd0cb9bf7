/*
 * Fetches the customer's airborne flights or today's flights as strings from the Google Earth
 * flight client, sending the user's name and password; a null user throws before any call is made.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.GoogleEarthFlightServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class GoogleEarthFlightService : WebServiceClientOwner<GoogleEarthFlightClient>, IGoogleEarthFlightService
    {
        public GoogleEarthFlightService(GoogleEarthFlightClient client) : base(client)
        {
        }

        public string GetCustomerAirborneFlights(IUser user) => Client.GetCustomerAirborneFlights(user.UserNameString, user.Password);

        public string GetCustomerTodayFlights(IUser user) => Client.GetCustomerTodayFlights(user.UserNameString, user.Password);
    }
}
