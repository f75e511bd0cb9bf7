/*
 * Splits list strings using separator text taken from the descriptions of the ListSeparators enum
 * members, looked up through EnumHelper. Detection checks the comma separator first, then the
 * space separator. GetValueList splits on the chosen separator, or returns the whole input as a
 * single item when no separator appears.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.DataEditor.ViewModel.Validation;
using EnumUtilities;

namespace SelnoTix.DataEditor.Helpers
{
    public class ListHelper
    {
        internal static bool DoesListContainSeparator(string list)
        {
            // True if the description of any ListSeparators member appears anywhere in the text; a
            // null list throws.
            return EnumHelper.GetAllValuesAndDescriptions(typeof(ListSeparators)).Any(s => list.Contains(s.Description.ToString()));
        }
        internal static bool DoesListContainSeparator(string list, ListSeparators listSeparator)
        {
            // First throws if no enum entry matches the requested separator.
            var separator = EnumHelper.GetAllValuesAndDescriptions(typeof(ListSeparators)).First(s => (ListSeparators)s.Value == listSeparator);

            return list.Contains(separator.Description.ToString());
        }

        internal static string GetListSeparatorDescription(ListSeparators listSeparator)
        {
            return EnumHelper.GetAllValuesAndDescriptions(typeof(ListSeparators)).First(s => (int)s.Value == (int)listSeparator).Description.ToString();
        }

        /// <summary>
        /// Only the comma or the space separator can be returned, and comma wins when both appear.
        /// When neither is found the result is an empty string, even if the text holds some other
        /// ListSeparators member.
        /// </summary>
        internal static string DetectSeparator(string value)
        {
            if (DoesListContainSeparator(value, ListSeparators.CommaSeparator))
            {
                return GetListSeparatorDescription(ListSeparators.CommaSeparator);
            }
            else if (DoesListContainSeparator(value, ListSeparators.SpaceSeparator))
            {
                return GetListSeparatorDescription(ListSeparators.SpaceSeparator);
            }

            return "";
        }

        internal static IEnumerable<string> GetValueList(string value)
        {
            var list = new List<string>();

            if (DoesListContainSeparator(value))
            {
                var seperator = DetectSeparator(value);
                // Each character of the separator text acts as a split point, and empty entries
                // are kept. An empty separator yields an empty char array, which String.Split
                // treats as splitting on whitespace.
                list.AddRange(value.Split(seperator.ToCharArray()));
            }
            else
            {
                list.Add(value);
            }

            return list;
        }
    }
}
