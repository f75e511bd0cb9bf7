/*
 * Speed with a speedUnitType unit, plus an optional corrected value, corrected unit and correction
 * source.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct SpeedTypeData
    {
        public Nullable<float> Value;
        public speedUnitType Unit;
        public Nullable<float> CorrectedValue;
        public speedUnitType CorrectedUnit;
        public string CorrectedSource;
    }
}
