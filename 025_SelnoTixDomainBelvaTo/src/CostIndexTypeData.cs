/*
 * Holds a nullable integer cost index and an optional corrected integer value.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct CostIndexTypeData
    {
        public Nullable<int> Value;
        public Nullable<int> CorrectedValue;
    }
}
