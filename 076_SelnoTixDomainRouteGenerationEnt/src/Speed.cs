/*
 * A speed, stored as an integer Value in its SpeedUnit; as a struct it is copied on assignment.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public struct Speed
    {
        public SpeedUnit Unit { get; set; }

        public int Value { get; set; }
    }
}
