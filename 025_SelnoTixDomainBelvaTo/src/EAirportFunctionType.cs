/*
 * Roles an airport can play: departure, destination, destination alternate or contingency savings.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public enum EAirportFunctionType
    {
        DepartureAirport,

        DestinationAirport,

        DestinationAlternate,

        ContingencySavingsAirport
    }
}
