/*
 * Plain data holder with no behaviour of its own: lists of column names, validation rules and
 * column descriptions, plus the sort-column and data-description strings.
 */
using System.Collections.Generic;

namespace SelnoTix.DataEditor.DataReader
{
    public class CSCFileContent
    {
        public List<string> ColumnNames { get; set; }
        public List<string> ValidationRules { get; set; }
        public List<string> ColumnDescriptions { get; set; }
        public string SortColumns { get; set; }
        public string DataDescription { get; set; }
    }
}
