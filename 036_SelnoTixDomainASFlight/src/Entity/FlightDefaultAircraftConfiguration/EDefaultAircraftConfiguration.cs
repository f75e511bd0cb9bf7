/*
 * Describes one default aircraft configuration: a set of matching criteria (aircraft types, tail
 * numbers, flight number, departure and destination airports, weekdays, a date range) and the
 * values it supplies (configuration id, pax, cargo, route, masses, cruise profile, payload, free
 * text). Equality rests only on a semicolon-joined identifier built from the criteria, so two
 * instances with the same criteria are equal even when their supplied values differ.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightDefaultAircraftConfiguration
{
  public class EDefaultAircraftConfiguration : IEDefaultAircraftConfiguration, IEquatable<EDefaultAircraftConfiguration>, Identifiable<string>
  {
    public IEnumerable<string> TypeOfAircrafts { get; set; }
    public IEnumerable<string> TailNumbers { get; set; }
    public string FlightNumber { get; set; }
    public IEnumerable<string> DepartureAirportIdentifiers { get; set; }
    public IEnumerable<string> DestinationAirportIdentifiers { get; set; }
    public IEnumerable<DayOfWeek> DayOfWeeks { get; set; }
    public DateTime? FromDate { get; set; }
    public DateTime? ToDate { get; set; }

    public int AircraftConfigurationId { get; set; }
    public int StandardPax { get; set; }

    public double? StandardCargo { get; set; }

    public string Route { get; set; }

    public double MTOM { get; set; }
    public double MLM { get; set; }

    public string CruiseProfileIdString { get; set; }

    public int CruiseProfileId { get; set; }

    public bool CruiseProfileWithInterpolated { get; set; }
    public double? StandardPayload { get; set; }
    public string FreeText { get; set; }

    public bool Equals(EDefaultAircraftConfiguration other)
    {
      if (other == null) { return false; }

      // GetIdentifier requires TypeOfAircrafts to be set, because it is aggregated without a null
      // check, while the other criteria are skipped when null.
      return this.GetIdentifier().Equals(other.GetIdentifier());
    }

    /// <summary>
    /// Example: types ["T1","T2"], DayOfWeeks [Monday], FlightNumber "F1" and every other criterion
    /// null gives "T1;T2;Monday;F1;". The segments carry no labels, so a null list and an empty
    /// list add the same nothing.
    /// </summary>
    public string GetIdentifier()
    {
      // typeOfAircraft;TailNumber;departureAirport;destinationAirport;weekday;DateTime;DateTime;
      string identifier = TypeOfAircrafts.Aggregate("", (current, typeOfAircraft) => current + (typeOfAircraft + ";"));

      // if any values exist, then include those in the identifier
      // If a value doesn't exist at each instance, then there won't be an aircraft configuration that match the search sequence
      if (TailNumbers != null)
        identifier += TailNumbers.Aggregate("", (current, tailNumber) => current + (tailNumber + ";"));

      if (DepartureAirportIdentifiers != null)
        identifier += DepartureAirportIdentifiers.Aggregate("", (current, airportIdentifier) => current + (airportIdentifier + ";"));

      if (DestinationAirportIdentifiers != null)
        identifier += DestinationAirportIdentifiers.Aggregate("", (current, airportIdentifier) => current + (airportIdentifier + ";"));

      if (DayOfWeeks != null)
        identifier = DayOfWeeks.Aggregate(identifier, (current, weekday) => current + (weekday.ToString() + ";"));

      // The dates are formatted by DateTime.ToString with the current culture, so the identifier
      // text for the same date depends on the thread culture.
      if (FromDate != null)
        identifier += FromDate.ToString() + ";";

      if (ToDate != null)
        identifier += ToDate.ToString() + ";";

      if (FlightNumber != null)
        identifier += FlightNumber + ";";

      return identifier;
    }
  }
}
