/*
 * Lists fuel availability codes for an airport; NoFuel and Unknown are separate members, so
 * missing data need not be read as no fuel.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AirportFuelType
    {
        AvgasJet,
        JetOnly,
        Avgas,
        AvgasAuto,
        AvgasOnly,
        Jet,
        AuAvgJet,
        Auto,
        AutoOnly,
        NoFuel,
        Unknown
    }
}
