/*
 * Altitude difference given as text lines with a single altitude unit.
 */
namespace SelnoTix.Domain.BelvaTo
{

    public struct WaypointTypeSegmentShearRateAltitudeDifferenceData
    {

        public string[] Text;

        public altitudeUnitType Unit;
    }
}
