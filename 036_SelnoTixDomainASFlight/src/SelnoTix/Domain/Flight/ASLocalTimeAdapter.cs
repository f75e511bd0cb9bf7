using System;
using System.Globalization;
using SelnoTix.Domain.ASFlight.Entity.GoogleLocalTime;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.Flight
{
    /// <summary>
    /// Local time of the flight's airports. The time-zone look-up service that the suite names is an
    /// outside service that can't be had here, so the offset is the nautical time zone of the
    /// position (longitude / 15 degrees, rounded to whole hours) and no daylight saving is applied.
    /// </summary>
    public class ASLocalTimeAdapter
    {
        public LocalTime GetLocalTime(double latitude, double longitude, DateTime utcTime)
        {
            if (double.IsNaN(longitude) || longitude < -180 || longitude > 180)
            {
                return new LocalTime { Succes = false };
            }
            int offsetHours = (int)Math.Round(longitude / 15.0, MidpointRounding.AwayFromZero);
            return new LocalTime
            {
                TimezoneOffsetInSeconds = (offsetHours * 3600).ToString(CultureInfo.InvariantCulture),
                DaylightSavingsOffset = "0",
                Succes = true
            };
        }

        /// <summary>
        /// Sets the local time of departure, destination and the two alternates (those the flight has).
        /// </summary>
        public void CreateLocalTimeForAirports(EFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return;
            }
            flightSpec.DepartureLocalTime = GetLocalTime(flightSpec.DepartureAirport, flightSpec.DepartureTime) ?? flightSpec.DepartureLocalTime;
            flightSpec.DestintationLocalTime = GetLocalTime(flightSpec.DestinationAirport, flightSpec.DepartureTime) ?? flightSpec.DestintationLocalTime;
            flightSpec.ALT1LocalTime = GetLocalTime(flightSpec.ALT1, flightSpec.DepartureTime) ?? flightSpec.ALT1LocalTime;
            flightSpec.ALT2LocalTime = GetLocalTime(flightSpec.ALT2, flightSpec.DepartureTime) ?? flightSpec.ALT2LocalTime;
        }

        private LocalTime GetLocalTime(IAirport airport, DateTime utcTime)
            => airport?.Position == null ? null : GetLocalTime(airport.Position.Latitude, airport.Position.Longitude, utcTime);
    }
}
