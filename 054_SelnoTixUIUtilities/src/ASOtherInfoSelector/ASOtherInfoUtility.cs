using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.UIUtilities.ASOtherInfoSelector
{
    /// <summary>
    /// Stateless helper shared through a lazily created singleton.
    /// </summary>
    public class ASOtherInfoUtility
    {
        private static readonly Lazy<ASOtherInfoUtility> instance = new Lazy<ASOtherInfoUtility>(() => new ASOtherInfoUtility());

        private ASOtherInfoUtility()
        { }

        public static ASOtherInfoUtility Instance => instance.Value;

        /// <summary>
        /// Ticks the items whose indicator the item 18 code names ("PBN/B1D1 DOF/240315 RMK/TCAS EQUIPPED") and gives
        /// each its text up to the next indicator of the list; the other items are unticked and emptied.
        /// </summary>
        public void ParseOtherInfoCode(IEnumerable<ASOtherInfoItem> items, string otherInfoCode)
        {
            var byIndicator = items.ToDictionary(e => e.ItemIndicator);
            var values = new Dictionary<string, List<string>>();
            List<string> current = null;
            foreach (var word in (otherInfoCode ?? string.Empty).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int slash = word.IndexOf('/');
                if (slash > 0 && byIndicator.ContainsKey(word.Substring(0, slash)))
                {
                    current = new List<string> { word.Substring(slash + 1) };
                    values[word.Substring(0, slash)] = current;
                }
                else
                {
                    current?.Add(word);
                }
            }

            foreach (var item in byIndicator.Values)
            {
                item.IsSelected = values.TryGetValue(item.ItemIndicator, out var value);
                item.ItemValue = item.IsSelected ? string.Join(" ", value) : string.Empty;
            }
        }
    }
}
