/*
 * A money amount, stored as a double Value read in its CurrencyUnit.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Currency : EntityBase
    {
        public CurrencyUnit Unit { get; set; }

        public double Value { get; set; }
    }
}
