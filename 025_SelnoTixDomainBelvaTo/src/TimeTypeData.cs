/*
 * Nullable timestamp, with corrected values kept as strings and a correction source.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{

    public struct TimeTypeData
    {
        public Nullable<DateTime> Value;
        public string[] CorrectedValue;
        public string CorrectedSource;
    }

}
