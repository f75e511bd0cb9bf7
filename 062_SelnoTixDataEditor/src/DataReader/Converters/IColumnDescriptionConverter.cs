/*
 * A contract for rewriting a column description, given the table it belongs to.
 */
namespace SelnoTix.DataEditor.DataReader.Converters
{
    internal interface IColumnDescriptionConverter
    {
        string ConvertDescription(string tableName, string columnDescription);
    }
}
