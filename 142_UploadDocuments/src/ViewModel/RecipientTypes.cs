/*
 * Lists recipient kinds with display descriptions. Explicit values: NotSelected is 0, FlightNumber
 * is 1, and the other kinds use -1 to -6.
 */
using System.ComponentModel;

namespace UploadDocuments.ViewModel
{
  public enum RecipientTypes
  {
    [Description("")] NotSelected = 0,
    [Description("Specific Flight")] SpecificFlight = -6,
    [Description("All Flights")] AllFlights = -1,
    [Description("Flightnumber (multiple STD)")] FlightNumber = 1,
    [Description("Specific Acft Tailnumber")] SpecificAircraftTailNumber = -3,
    [Description("Aircraft Type")] AircraftType = -4,
    [Description("Airport ICAO/IATA")] Airport = -5,
    [Description("Company Documents")] CompanyDocument = -2
  }
}
