/*
 * Writes a data set to disk as semicolon-delimited text. It writes a header line of column names,
 * then one line per row, with rows ordered by the integer in their first column. When the first
 * column holds line numbers, that column is dropped from both the header and the rows, but it
 * still sets the row order. GetIntDataValue supplies the sort key; it logs a warning and throws
 * when a row cannot yield an integer, which aborts the save before anything is written.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using SelnoTix.DataEditor.DataReader;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.DataEditor.DataSaver
{
    public class CsvFileSaver
    {
        const string FIELD_DELIMITER = ";";
        internal void SaveData(IPPS8DataSet dataset, ASFileName fileName)
        {
            // Null input makes the save a silent no-op: no file is created or truncated.
            if (dataset == null || fileName == null)
            {
                return;
            }

            var fileContent = new StringBuilder();

            var columnNames = dataset.ColumnNames;

            if (dataset.FirstColumnIsLineNumber)
            {
                // ToList makes a new list, so removing the line-number name leaves the data set's
                // own ColumnNames untouched.
                var clone = columnNames.ToList();
                clone.RemoveAt(0);
                columnNames = clone;
            }

            fileContent.AppendLine(string.Join(FIELD_DELIMITER, columnNames));

            // Sorting happens before the line-number column is skipped, so that column still fixes
            // the order; line numbers 3, 1, 2 write their rows in the order 1, 2, 3. The sort runs
            // before the file is written, so a non-integer key throws and leaves any existing file
            // as it was.
            foreach (var row in dataset.GetData(false).OrderBy(d => GetIntDataValue(d, 0)))
            {
                // Each field is written through ToString with no quoting or escaping.
                var fields = row.ItemArray.Select(field => field.ToString());

                if (dataset.FirstColumnIsLineNumber)
                {
                    fields = fields.Skip(1);
                }

                fileContent.AppendLine(string.Join(FIELD_DELIMITER, fields));
            }

            // The whole text is built in memory and written in one call, replacing any existing
            // file.
            File.WriteAllText(fileName.Path, fileContent.ToString());
        }

        private int GetIntDataValue(DataRow dataRow, int columnNumber)
        {
            if (dataRow == null)
            {
                var message = $"Error getting integer value from datarow - row is missing (null)";
                GetLogger().Warning(message);
                throw new Exception(message);
            }

            if (columnNumber < 0 || columnNumber > dataRow.ItemArray.Length)
            {
                var message = $"Error getting integer value from datarow - requested column number: {columnNumber} is out of range (0-{dataRow.ItemArray.Length})";
                GetLogger().Warning(message);
                throw new Exception(message);
            }

            // Parses the cell's text form, so a stored "12" and a stored 12 both sort as 12;
            // DBNull turns into empty text and fails here.
            if (!int.TryParse(dataRow[columnNumber].ToString(), out int value))
            {
                var message = $"Error getting integer value from datarow - value: {dataRow[columnNumber]} in requested column number: {columnNumber} is not an integer type";
                GetLogger().Warning(message);
                throw new Exception(message);
            }

            return value;
        }

        private ASLog GetLogger()
        {
            return ASLogManager.Instance.GetLogger(typeof(CsvFileSaver));
        }
    }
}
