/*
 * A contract for rewriting a column name, given the table it belongs to.
 */
namespace SelnoTix.DataEditor.DataReader.Converters
{
    internal interface IColumnNameConverter
    {
        string ConvertName(string tableName, string columnName);
    }
}
