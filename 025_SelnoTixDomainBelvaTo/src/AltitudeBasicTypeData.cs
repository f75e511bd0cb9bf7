/*
 * Pairs an estimated and an actual altitude, each held as AltitudeTypeData.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct AltitudeBasicTypeData
    {
        public AltitudeTypeData EstimatedAltitudeData;
        public AltitudeTypeData ActualAltitude;
    }
}
