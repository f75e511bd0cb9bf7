/*
 * Segment wind shear: vertical wind change as a speed, plus an altitude difference.
 */
namespace SelnoTix.Domain.BelvaTo
{

    public struct WaypointTypeSegmentShearRateData
    {

        public SpeedTypeData SegmentVerticalWindChange;

        public WaypointTypeSegmentShearRateAltitudeDifferenceData AltitudeDifferenceData;
    }
}
