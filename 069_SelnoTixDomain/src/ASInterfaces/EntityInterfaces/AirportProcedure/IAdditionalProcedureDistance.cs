/*
 * Ties an airport, procedure identifier, runway and point identifier to a double Distance, all
 * read-write.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure
{
    public interface IAdditionalProcedureDistance
    {
        IAirport Airport { get; set; }
        string ProcedureIdentifier { get; set; }
        IRunway Runway { get; set; }
        string PointIdentifier { get; set; }
        double Distance { get; set; }
    }
}
