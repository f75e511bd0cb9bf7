/*
 * Weight in kg, t or lb, with an optional corrected value, corrected unit and correction source.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct WeightTypeData
    {
        public Nullable<float> Value;
        public weightUnitType Unit;
        public Nullable<float> CorrectedValue;
        public weightUnitType CorrectedUnit;
        public string CorrectedSource;
    }
}
