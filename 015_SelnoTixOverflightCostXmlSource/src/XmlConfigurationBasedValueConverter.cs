/*
 * Converts numeric values between units using rates read once from the unit definitions at
 * construction. The constructor builds a two-level lookup, and GetConversionRate is the single
 * lookup behind CanConvert, Convert and TryConvert, with a rate of 0 meaning no conversion.
 * IntegrityCheck walks the same lookup and requires each listed conversion to have its reverse.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.OverflightCost.Core;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class XmlConfigurationBasedValueConverter : IParameterValueConverter
    {
        /// <summary>
        /// The outer key is the source unit code and the inner key is the target code; the value is
        /// the multiplier applied to a source value.
        /// </summary>
        private readonly IReadOnlyDictionary<string, IReadOnlyDictionary<string, double>> conversionLookup;

        /// <summary>
        /// Shared by units that list no conversions, so they still count as known but convert to
        /// nothing else.
        /// </summary>
        private static readonly IReadOnlyDictionary<string, double> EmptyLookup =
            new Dictionary<string, double>(0);

        public XmlConfigurationBasedValueConverter(IUnitDefinitionXmlSourceProvider sourceProvider)
        {
            // A missing set or a missing definitions array gives an empty lookup rather than a
            // failure.
            var unitDefinitions = sourceProvider.GetUnitDefinitionSet()?.UnitDefinitions ?? new XmlSchema.UnitSchema.UnitDefinition[0];

            var lookup =
                new Dictionary<string, IReadOnlyDictionary<string, double>>(unitDefinitions.Length);
            for (int i = 0; i < unitDefinitions.Length; i++)
            {
                var def = unitDefinitions[i];
                var conversions = def.Conversions ?? new XmlSchema.UnitSchema.UnitConversionValue[0];
                if (conversions.Length != 0)
                {
                    // Dictionary.Add and ToDictionary throw on a repeated unit code, or on a
                    // repeated target code within one unit, so duplicates abort construction.
                    lookup.Add(def.Code, conversions.ToDictionary(x => x.TargetCode, x => x.ConversionRate));
                }
                else
                {
                    lookup.Add(def.Code, EmptyLookup);
                }
            }

            conversionLookup = lookup;
        }

        public bool CanConvert(string sourceUnitCode, string targetUnitCode)
        {
            if (sourceUnitCode == targetUnitCode)
            {
                return true;
            }

            // Equal codes succeed even for units that were never defined; otherwise a pair
            // converts only when a non-zero rate is stored.
            return GetConversionRate(sourceUnitCode, targetUnitCode) != 0;
        }

        public double Convert(string sourceUnitCode, string targetUnitCode, double value)
        {
            var converted = ConvertInternal(sourceUnitCode, targetUnitCode, value);
            if (converted.HasValue)
            {
                return converted.Value;
            }

            throw new OverflightCostException($"Unable to convert between {sourceUnitCode} and {targetUnitCode}");
        }

        public bool TryConvert(string sourceUnitCode, string targetUnitCode, double value, out double result)
        {
            var converted = ConvertInternal(sourceUnitCode, targetUnitCode, value);
            // On failure the result is 0 and the method returns false instead of throwing.
            result = converted ?? default;

            return converted.HasValue;
        }

        private double? ConvertInternal(string sourceUnitCode, string targetUnitCode, double value)
        {
            double rate = GetConversionRate(sourceUnitCode, targetUnitCode);
            if (rate == 0)
            {
                return null;
            }

            // For example, a stored rate of 2.5 from A to B turns 4 into 10.
            return value * rate;
        }

        private double GetConversionRate(string sourceUnitCode, string targetUnitCode)
        {
            if (sourceUnitCode == targetUnitCode)
            {
                return 1;
            }

            if (conversionLookup.TryGetValue(sourceUnitCode, out var innerDictionary) &&
                innerDictionary.TryGetValue(targetUnitCode, out var rate))
            {
                return rate;
            }

            return 0;
        }

        public void IntegrityCheck()
        {
            var issues = new List<string>();
            foreach (var sourceUnitConversions in conversionLookup)
            {
                // Collects every pair whose reverse is missing, for example A lists B but B has no
                // rate back to A, then throws once with each issue on its own line.
                foreach (var targetUnitCode in sourceUnitConversions.Value.Keys)
                {
                    if (!CanConvert(targetUnitCode, sourceUnitConversions.Key))
                    {
                        issues.Add($"Missing expected conversion from {targetUnitCode} to {sourceUnitConversions.Key}");
                    }
                }
            }

            if (issues.Count > 0)
            {
                throw new OverflightCostException($"Integrity check of {nameof(XmlConfigurationBasedValueConverter)} failed: {string.Join(Environment.NewLine, issues)}");
            }
        }
    }
}
