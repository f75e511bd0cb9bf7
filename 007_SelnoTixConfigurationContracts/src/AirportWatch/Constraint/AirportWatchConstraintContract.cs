/*
 * Flat record of an airport code string, a double radius and an integer customer id; the radius
 * unit is not fixed here.
 */
namespace SelnoTix.Configuration.Contracts.AirportWatch.Constraint
{
    public class AirportWatchConstraintContract
    {
        public string AirportIcao { get; set; }
        public double ConstraintRadius { get; set; }
        public int CustomerId { get; set; }
    }
}
