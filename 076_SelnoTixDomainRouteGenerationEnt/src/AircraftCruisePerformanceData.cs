/*
 * One cruise performance reading: fuel flow as a Weight and speed as a Length.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftCruisePerformanceData : EntityBase
    {
        public Weight FuelFlow { get; set; }
        public Length Speed { get; set; }
    }
}
