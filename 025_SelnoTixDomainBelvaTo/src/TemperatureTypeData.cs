/*
 * Temperature in C, F or K, with an optional corrected value, corrected unit and correction
 * source.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{

    public struct TemperatureTypeData
    {
        public Nullable<float> Value;
        public temperatureUnitType Unit;
        public Nullable<float> CorrectedValue;
        public temperatureUnitType CorrectedUnit;
        public string CorrectedSource;
    }

}
