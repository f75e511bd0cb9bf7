/*
 * Holding performance given as a single fuel flow Weight.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class HoldingData : EntityBase
    {
        public Weight FuelFlow { get; set; }
    }
}
