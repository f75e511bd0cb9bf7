/*
 * Holds a parameter together with its value, cached per unit. The constructor stores the given
 * value under the parameter's own unit. GetValue treats a null unit as that unit and returns a
 * cached value when one exists. Otherwise it asks the optional factory and caches any non-null
 * result, so a conversion that returns null is attempted again on the next request.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    public class ValuedParameter
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>();

        public ValuedParameter(Parameter parameter, object value)
        {
            Parameter = parameter;
            values.Add(parameter.Unit, value);
        }

        public Parameter Parameter { get; private set; }

        internal object GetValue(string unit, Func<ValuedParameter, string, object> valueFactory = null)
        {
            unit = unit ?? Parameter.Unit;
            if (!values.TryGetValue(unit, out var val))
            {
                val = valueFactory?.Invoke(this, unit);
                if (val != null)
                {
                    values.Add(unit, val);
                }
            }
            return val;
        }

        public object Value => GetValue(Parameter.Unit);

        internal IReadOnlyDictionary<string, object> AvailableValues => values;

        public bool IsNumeric => Parameter.IsNumeric;

        public bool IsString => Parameter.IsString;
    }
}
