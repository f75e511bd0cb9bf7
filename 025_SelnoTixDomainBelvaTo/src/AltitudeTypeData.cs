/*
 * Altitude value with its unit, plus an optional corrected value, its own unit and a source
 * string.
 */
using System;

namespace SelnoTix.Domain.BelvaTo
{
    public struct AltitudeTypeData
    {
        public Nullable<float> Value;
        /// <summary>
        /// When unset, this reads as ft100, the enum's zero member.
        /// </summary>
        public altitudeUnitType Unit;
        public Nullable<float> CorrectedValue;
        public altitudeUnitType CorrectedUnit;
        public string CorrectedSource;
    }
}
