/*
 * Mass flow rate in kg or lb per hour or second, plus an optional corrected value, corrected unit
 * and source.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct FlowTypeData
    {
        public Nullable<float> Value;
        public flowUnitType Unit;
        public Nullable<float> CorrectedValue;
        public flowUnitType CorrectedUnit;
        public string CorrectedSource;
    }

}
