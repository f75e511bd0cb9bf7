/*
 * Declares the two steps callers follow: build an EDTOFlightLog from user, aircraft, route and
 * timing data, then pass that log in to get its validation result.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces
{
    /// <summary>
    /// Validates flights with the Network Manager, reusing recent identical answers (implemented by NMValidationManager).
    /// </summary>
    public interface INMValidationManager
    {
        /// <summary>
        /// The input type matches what CreateEDTOFlightLog returns, so its output can be passed
        /// straight in.
        /// </summary>
        EFlightValidationResult RequestNMValidationResult(EDTOFlightLog input);

        /// <summary>
        /// Distance is an int in nautical miles, while flighTimeInMinutes is a double, so it can
        /// hold fractional minutes.
        /// </summary>
        EDTOFlightLog CreateEDTOFlightLog(IUser user, IEAircraft aircraft, IEFlightRules flightRules, IEATCTypeOfFlight typeOfFlight, int cruiseSpeed, IAirport departureAirport, IAirport destinationAirport, DateTime departureTime, int flightLevel, string atcRoute, int distanceInNauticalMiles, double flighTimeInMinutes);
    }
}
