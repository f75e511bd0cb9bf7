/*
 * Pairs a procedure's own Id string with its ArincIdentifier string.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportProcedureIdentifier : EntityBase
    {
        public string Id { get; set; }

        public string ArincIdentifier { get; set; }
    }
}
