/*
 * Read-only list of allowed string values with an optional default. A null list becomes empty. A
 * non-empty default must match an entry case-insensitively, and the stored default takes the
 * entry's spelling: for values ["A", "b"] and default "B", DefaultValue is "b". If nothing
 * matches, the constructor throws ArgumentException.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.OverflightCost.Core
{
    public class ListValueCollection : IReadOnlyCollection<string>
    {
        private readonly List<string> values;
        public ListValueCollection(IEnumerable<string> values, string defaultValue = null)
        {
            this.values = (values ?? Enumerable.Empty<string>()).ToList();
            if (!string.IsNullOrEmpty(defaultValue))
            {
                DefaultValue = this.values.Find(x => x.Equals(defaultValue, StringComparison.OrdinalIgnoreCase));
                if (!HasDefaultValue)
                {
                    throw new ArgumentException("Unable to find default value '" + defaultValue + "' in the supplied list of '" + string.Join(",", values) + "'");
                }
            }
        }

        public string DefaultValue { get; private set; }

        public bool HasDefaultValue => !string.IsNullOrEmpty(DefaultValue);

        public int Count => values.Count;

        public IEnumerator<string> GetEnumerator() => values.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
