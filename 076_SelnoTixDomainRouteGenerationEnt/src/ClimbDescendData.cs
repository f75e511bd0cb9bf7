/*
 * Distance, fuel and time for a climb or a descent segment.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ClimbDescendData : EntityBase
    {
        public Length DistanceCovered { get; set; }
        public Weight Fuel { get; set; }
        public Time Time { get; set; }

    }
}
