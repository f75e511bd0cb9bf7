/*
 * A time amount, stored as a double Value read in its TimeUnit.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Time : EntityBase
    {
        public TimeUnit Unit { get; set; }

        public double Value { get; set; }
    }
}
