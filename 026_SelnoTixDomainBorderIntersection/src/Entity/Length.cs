/*
 * Pairs a numeric value with its unit; no unit conversion is done here.
 */
namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public enum LengthUnit
    {
        Feet,
        Meter,
        Kilometer,
        NauticalMile
    }

    public class Length
    {
        public LengthUnit Unit { get; set; }
        public double Value { get; set; }
    }
}
