/*
 * A column name converter that applies the ToTitleCase string extension to every name, regardless
 * of table.
 */
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.DataEditor.DataReader.Converters
{
    internal class TitleCaseConverter : IColumnNameConverter
    {
        public string ConvertName(string tableName, string columnName)
        {
            return columnName.ToTitleCase();
        }
    }
}
