/*
 * Integer flight level, ISA deviation and wind component that mark the conditions of one
 * performance point.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ISAPoint : EntityBase
    {
        public int FlightLevel { get; set; }
        public int IsaDeviation { get; set; }
        public int WindComponent { get; set; }
    }
}
