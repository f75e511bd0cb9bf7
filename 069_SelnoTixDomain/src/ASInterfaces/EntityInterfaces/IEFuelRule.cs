/*
 * Declares a named fuel rule. It narrows its scope by aircraft types, flight number, tail numbers
 * and departure and destination airports, plus two negated airport fields. It then gives reserve,
 * holding, contingency and no-alternate fuel values, a final reserve altitude, a fuel flow type
 * and a remark.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFuelRule
    {
        IEnumerable<IEAircraft> TypeOfAircraft { get; set; }
        string FlightNumber { get; set; }
        IEnumerable<string> TailNumber { get; set; }
        string DepartureAirportIdentifier { get; set; }
        string DestinationAirportIdentifier { get; set; }
        /// <summary>
        /// The minute, contingency and altitude values are strings, while FinalReserveFuel,
        /// HoldingFuel and the two no-alternate values are ints, so the two groups are read
        /// differently.
        /// </summary>
        string FinalReserveMinutes { get; set; }
        int FinalReserveFuel { get; set; }
        int AdditionalTimeIfNoAlternates { get; set; }
        int AdditionalFuelIfNoAlternates { get; set; }
        string HoldingFuelMinutes { get; set; }
        int HoldingFuel { get; set; }
        string ContigencyFuelMinutes { get; set; }
        string ContigencyFuel { get; set; }
        string RuleName { get; set; }
        string FinalReserveAltitude { get; set; }
        string FuelFlowType { get; set; }
        string ContigencyFuelPercentage { get; set; }
        string Remark { get; set; }
        string NotDepartureAirportIdentifier { get; set; }
        string NotDestinationAirportIcaoCode { get; set; }
    }
}
