/*
 * Turns the schedule's departure, destination and two alternate ICAO codes into airports and
 * writes them onto the flight specification. One local lookup is shared by all four codes and
 * records each failure on the same error result, so every problem with one flight ends up in a
 * single ErrorString.
 */
using System;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Manager
{
    public partial class MFlightScheduleLoader
    {
        /// <summary>
        /// Departure and destination of the schedule must be known airports; the alternates are set when given.
        /// An unknown or invalid airport marks the error that ToFlightSpec has prepared.
        /// </summary>
        private void InitializeAirports(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Fetched once for the departure time and user, then shared by all four lookups.
            var airportManager = AirportManager.GetInstance(flightSpec.DepartureTime, m_user);
            IAirport Find(string icao, bool required, ref FlightSpecificationErrorResult result)
            {
                // A missing required code only sets ErrorOccurred and adds nothing to ErrorString.
                // A missing alternate just gives null.
                if (string.IsNullOrEmpty(icao))
                {
                    if (required) result.ErrorOccurred = true;
                    return null;
                }
                IAirport airport = airportManager.GetAirportByICAO(icao);
                // A user airport without a FIR counts as invalid, the same as an unknown code. It
                // is also logged as a warning.
                if (airport == null || (airport is EUserAirport && string.IsNullOrEmpty(airport.FIR)))
                {
                    if (airport != null)
                        ASLogManager.Instance.GetLogger(typeof(MFlightScheduleLoader)).Warning(string.Format(m_UserAirportNotValidMessage, icao, string.Empty));
                    result.ErrorOccurred = true;
                    // Each bad code is added with a leading space, so unknown codes EDDX then XXXX
                    // give " EDDX XXXX".
                    result.ErrorString += " " + icao;
                    return null;
                }
                return airport;
            }

            // All four lookups run even after a failure, so every bad code is collected.
            flightSpec.DepartureAirport = Find(flight.Dep, true, ref errorResult);
            flightSpec.DestinationAirport = Find(flight.Dest, true, ref errorResult);
            flightSpec.ALT1 = Find(flight.Alt1, false, ref errorResult);
            flightSpec.ALT2 = Find(flight.Alt2, false, ref errorResult);
        }
    }
}
