/*
 * Maps a fixed set of lower-case column abbreviations to display spellings, whatever the table;
 * any other column name is returned unchanged.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.DataEditor.DataReader.Converters
{
    internal class AbbreviationConverter : IColumnNameConverter
    {
        private static Dictionary<string, string> knownAbbreviationCorrections = new Dictionary<string, string> {
            { "toa", "TOA" },
            { "fltno", "Flt No" },
            { "fromdate", "From date" },
            {"todate", "To date" },
            {"fromtime", "From time"},
            {"totime", "To time"},
            {"adeqapt", "Adeq. apt."},
        };

        public string ConvertName(string tableName, string columnName)
        {
            // The lookup ignores case because the key is lowered, so FLTNO becomes Flt No; a miss
            // keeps the caller's original casing.
            var key = columnName.ToLowerInvariant();
            if (knownAbbreviationCorrections.TryGetValue(key, out string newCase))
            {
                return newCase;
            }
            return columnName;
        }
    }
}
