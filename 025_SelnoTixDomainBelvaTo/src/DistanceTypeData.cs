/*
 * Distance with a unit, plus an optional corrected value, corrected unit and correction source.
 * The values are nullable, so either can be absent.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct DistanceTypeData
    {
        public Nullable<float> Value;
        public distanceUnitType Unit;
        public Nullable<float> CorrectedValue;
        public distanceUnitType CorrectedUnit;
        public string CorrectedSource;
    }
}
