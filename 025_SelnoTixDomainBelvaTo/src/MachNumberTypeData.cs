/*
 * Mach number as a nullable decimal with an optional corrected value; it has no unit field.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct MachNumberTypeData
    {
        public Nullable<decimal> Value;
        public Nullable<decimal> CorrectedValue;
    }
}
