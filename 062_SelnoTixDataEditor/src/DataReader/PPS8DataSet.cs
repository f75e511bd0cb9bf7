/*
 * Wraps a DataTable whose first column is, by default, a hidden integer line number, followed by
 * columns named from a schema through a chain of name converters. Row order is carried by that
 * number, not by position in Rows: inserts append a DataRow and renumber the others, and moves
 * swap numbers between neighbours. The description and validation-rule lists are kept aligned by
 * index with the columns, so the visible variants can skip hidden columns. The insert, move and
 * maximum operations parse column 0 of each row they scan, and throw if one fails.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SelnoTix.DataEditor.DataReader.Converters;

namespace SelnoTix.DataEditor.DataReader
{
    /// <summary>
    /// The public face of a loaded data table; row positions in it are expressed through the
    /// integer in column 0.
    /// </summary>
    public interface IPPS8DataSet
    {
        DataTable DataTable { get; }

        bool HasData { get; }

        bool FirstColumnIsLineNumber { get; }

        IEnumerable<string> ColumnNames { get; }

        IEnumerable<string> VisibleColumnNames { get; }
        DataView DefaultView { get; }
        string Description { get; }

        List<string> ColumnDescriptions { get; }

        List<string> VisibleColumnDescriptions { get; }

        List<string> ValidationRules { get; }

        List<string> VisibleValidationRules { get; }

        string SortColumns { get; }

        IEnumerable<DataRow> GetData(bool includeFirstColumn = false);

        void AddRow(object[] values);

        bool IsColumnHidden(string columnName);

        DataRow InsertRow(DataRow row);

        DataRow InsertRowBelow(DataRow row);

        bool CanMoveRowUp(DataRow row);

        bool MoveRowUp(DataRow row);

        bool CanMoveRowDown(DataRow row);

        bool MoveRowDown(DataRow row);

        int GetMaxLineNumberFromDataSet();
    }

    internal class PPS8DataSet : IPPS8DataSet
    {
        /// <summary>
        /// Raw schema names that mark a column as unused; such columns are hidden, as are columns
        /// with blank names. The comparison uses the lower-cased raw name.
        /// </summary>
        private const string DO_NOT_USE_COLUMN_NAME = "do not use";
        private const string NO_USE_COLUMN_NAME = "nouse";
        private const string NOT_IN_USE_COLUMN_NAME = "not in use";
        /// <summary>
        /// The name of the hidden first column, and also the description placed at index 0 when
        /// descriptions are assigned.
        /// </summary>
        private const string LINE_NUMBER_COLUMN_NAME = "Line number";
        /// <summary>
        /// Converter chains for column names and for descriptions, applied in sequence so that each
        /// converter receives the previous one's output.
        /// </summary>
        private readonly IEnumerable<IColumnNameConverter> headerConverters;
        private readonly IEnumerable<IColumnDescriptionConverter> descriptionConverters;


        public PPS8DataSet(string tableName, IEnumerable<IColumnNameConverter> headerConverters, IEnumerable<IColumnDescriptionConverter> descriptionConverters)
        {
            DataTable = new DataTable(tableName);
            this.headerConverters = headerConverters;
            this.descriptionConverters = descriptionConverters;
        }


        public DataTable DataTable { get; }

        public bool HasData => DataTable != null && DataTable.Rows.Count > 0;

        private IEnumerable<string> _columnNames;

        public DataView DefaultView => DataTable.DefaultView;

        public IEnumerable<string> ColumnNames
        {
            get
            {
                // Built once on first read and then reused, so it must not be read before
                // CreateDataSetColumns has run or it stays empty.
                if (_columnNames == null)
                {
                    var columnNames = new List<string>();
                    foreach (DataColumn column in DataTable.Columns)
                    {
                        columnNames.Add(column.ColumnName);
                    }
                    _columnNames = columnNames;
                }
                return _columnNames;
            }
        }
        private IEnumerable<string> _visibleColumnNames;

        public IEnumerable<string> VisibleColumnNames
        {
            get
            {
                // Cached in the same way as ColumnNames; hidden columns, including the line-number
                // column, are left out.
                if (_visibleColumnNames == null)
                {
                    var columnNames = new List<string>();
                    foreach (DataColumn column in DataTable.Columns)
                    {
                        if (column.ColumnMapping != MappingType.Hidden)
                        {
                            columnNames.Add(column.ColumnName);
                        }
                    }
                    _visibleColumnNames = columnNames;
                }
                return _visibleColumnNames;
            }
        }
        private List<string> _columnDescriptions;

        public string Description { get; set; }

        public List<string> ColumnDescriptions

        {
            get => _columnDescriptions;
            set
            {
                // Each description goes through the description converters. The line-number entry
                // is inserted afterwards, so it is not converted, and index i then matches column
                // i.
                _columnDescriptions = value.Select(d => GetColumnDescription(d)).ToList();
                if (FirstColumnIsLineNumber)
                {
                    _columnDescriptions.Insert(0, LINE_NUMBER_COLUMN_NAME);
                }
            }
        }

        public List<string> VisibleColumnDescriptions
        {
            get
            {
                var visibleColumnDescriptions = new List<string>();

                // Returns an empty list unless there is exactly one description per column,
                // because the index walk below relies on that pairing; three schema descriptions
                // plus the inserted Line number entry match four columns.
                if (_columnDescriptions == null || !_columnDescriptions.Any() || DataTable?.Columns == null || DataTable.Columns.Count != _columnDescriptions.Count) { return visibleColumnDescriptions; }

                var index = 0;
                foreach (DataColumn column in DataTable.Columns)
                {
                    if (column.ColumnMapping != MappingType.Hidden)
                    {
                        visibleColumnDescriptions.Add(_columnDescriptions[index]);
                    }
                    index++;
                }

                return visibleColumnDescriptions;
            }
        }

        private List<string> _validationRules;

        public List<string> ValidationRules
        {
            get => _validationRules;
            set
            {
                _validationRules = value;
                if (FirstColumnIsLineNumber)
                {
                    // An empty rule is inserted for the line-number column so that rule i lines up
                    // with column i; the insert goes into the very list that was assigned.
                    _validationRules.Insert(0, string.Empty);
                }
            }
        }

        public List<string> VisibleValidationRules
        {
            get
            {
                var visibleValidationRules = new List<string>();

                // Follows the same pairing rule as VisibleColumnDescriptions: if the rule count
                // differs from the column count, the result is an empty list.
                if (_validationRules == null || !_validationRules.Any() || DataTable?.Columns == null || DataTable.Columns.Count != _validationRules.Count) { return visibleValidationRules; }

                var index = 0;
                foreach (DataColumn column in DataTable.Columns)
                {
                    if (column.ColumnMapping != MappingType.Hidden)
                    {
                        visibleValidationRules.Add(_validationRules[index]);
                    }
                    index++;
                }

                return visibleValidationRules;
            }
        }

        public string SortColumns { get; set; }

        public bool FirstColumnIsLineNumber { get; set; }


        public void AddRow(object[] values)
        {
            // A null or empty array adds nothing; otherwise the values fill the new row's columns
            // from the first, line number included.
            if (values == null || !values.Any())
            {
                return;
            }

            var row = DataTable.NewRow();
            row.ItemArray = values;
            DataTable.Rows.Add(row);
        }

        /// <summary>
        /// Places a new, otherwise empty row above the given one. The given row's number N goes to
        /// the new row after every row numbered N or higher moves up one. With rows 10, 11 and 12
        /// and N = 11, the result is 10, 11 (new), 12, 13.
        /// </summary>
        public DataRow InsertRow(DataRow row)
        {
            if (!int.TryParse(row[0].ToString(), out int lineNumber))
            {
                throw new Exception("Could not parse line number in dataset");
            }

            ModifyAllLineNumbersEqualToOrAbove(lineNumber);

            var newRow = DataTable.NewRow();
            newRow[0] = lineNumber;
            DataTable.Rows.Add(newRow);

            return newRow;
        }

        /// <summary>
        /// Places a new row directly after the given one by taking the number of the next-higher
        /// row and shifting that row and all rows above it. With rows 10 and 15, inserting below 10
        /// gives the new row 15 and turns the old 15 into 16. Below the last row, AddNewRow is
        /// used.
        /// </summary>
        public DataRow InsertRowBelow(DataRow row)
        {
            if (!int.TryParse(row[0].ToString(), out int lineNumber))
            {
                throw new Exception("Could not parse line number in dataset");
            }

            var nextRow = GetNextRow(lineNumber);
            if (nextRow == null)
            {
                return AddNewRow();
            }

            if (!int.TryParse(nextRow[0].ToString(), out int nextRowLineNumber))
            {
                throw new Exception("Could not parse nextRow line number in dataset");
            }

            ModifyAllLineNumbersEqualToOrAbove(nextRowLineNumber);

            var newRow = DataTable.NewRow();
            newRow[0] = nextRowLineNumber;
            DataTable.Rows.Add(newRow);

            return newRow;
        }

        public DataRow AddNewRow()
        {
            // Uses one more than the current highest number; in an empty table that is 1, because
            // the maximum is then reported as 0.
            var maxLineNumber = GetMaxLineNumberFromDataSet() + 1;

            var row = DataTable.NewRow();
            row[0] = maxLineNumber;
            DataTable.Rows.Add(row);

            return row;
        }

        /// <summary>
        /// Scans column 0 of every row; any value that is not an integer throws an exception.
        /// </summary>
        public int GetMaxLineNumberFromDataSet()
        {
            if (DataTable.Rows.Count == 0)
            {
                return 0;

            }
            var maxLineNumber = -1;

            foreach (DataRow row in DataTable.Rows)
            {
                if (!int.TryParse(row[0].ToString(), out int lineNumber))
                {
                    throw new Exception("Could not parse line number in dataset");
                }

                if (lineNumber > maxLineNumber)
                {
                    maxLineNumber = lineNumber;
                }
            }

            return maxLineNumber;
        }

        public bool CanMoveRowUp(DataRow row)
        {
            if (row == null)
            {
                return false;
            }

            if (!int.TryParse(row[0].ToString(), out int lineNumber))
            {
                throw new Exception("Could not parse line number in dataset");
            }

            // A row can move up whenever some row has a smaller number; a null row cannot move.
            return !IsLowestLineNumber(lineNumber);
        }

        /// <summary>
        /// Swaps line numbers with the row that has the nearest smaller number instead of moving
        /// the DataRow itself. With rows 10 and 12, moving 12 up gives it 10 and gives the other
        /// row 12.
        /// </summary>
        public bool MoveRowUp(DataRow row)
        {
            if (row == null)
            {
                return false;
            }

            if (!int.TryParse(row[0].ToString(), out int lineNumber))
            {
                throw new Exception("Could not parse line number in dataset");
            }

            var previousRow = GetPreviousRow(lineNumber);
            if (previousRow == null)
            {
                return false;
            }


            if (!int.TryParse(previousRow[0].ToString(), out int previousRowLineNumber))
            {
                throw new Exception("Could not parse previous row line number in dataset");
            }

            previousRow[0] = lineNumber;
            row[0] = previousRowLineNumber;

            return true;
        }



        public bool CanMoveRowDown(DataRow row)
        {
            if (row == null)
            {
                return false;
            }

            if (!int.TryParse(row[0].ToString(), out int lineNumber))
            {
                throw new Exception("Could not parse line number in dataset");
            }

            // A row can move down whenever some row has a larger number.
            return !IsHighestLineNumber(lineNumber);
        }

        /// <summary>
        /// The counterpart of MoveRowUp: swaps with the row that has the nearest larger number, and
        /// returns false when there is none.
        /// </summary>
        public bool MoveRowDown(DataRow row)
        {
            if (row == null)
            {
                return false;
            }

            if (!int.TryParse(row[0].ToString(), out int lineNumber))
            {
                throw new Exception("Could not parse line number in dataset");
            }

            var nextRow = GetNextRow(lineNumber);
            if (nextRow == null)
            {
                return false;
            }


            if (!int.TryParse(nextRow[0].ToString(), out int nextRowLineNumber))
            {
                throw new Exception("Could not parse next row line number in dataset");
            }

            nextRow[0] = lineNumber;
            row[0] = nextRowLineNumber;

            return true;
        }

        /// <summary>
        /// Returns the row with the smallest number strictly greater than lineNumber, or null.
        /// Int32.MinValue marks that nothing has been found yet, and among equal numbers the first
        /// row met is kept.
        /// </summary>
        private DataRow GetNextRow(int lineNumber)
        {
            DataRow nextRow = null;
            var currentHighestLineNumber = Int32.MinValue;


            foreach (DataRow row in DataTable.Rows)
            {
                if (!int.TryParse(row[0].ToString(), out int lowestLineNumber))
                {
                    throw new Exception("Could not modify line number in dataset");
                }

                if (lowestLineNumber > lineNumber)
                {
                    if (currentHighestLineNumber == Int32.MinValue || lowestLineNumber < currentHighestLineNumber)
                    {
                        currentHighestLineNumber = lowestLineNumber;
                        nextRow = row;
                    }
                }
            }

            return nextRow;
        }

        /// <summary>
        /// Returns the row with the largest number strictly smaller than lineNumber, or null, with
        /// Int32.MaxValue as the marker for nothing found.
        /// </summary>
        private DataRow GetPreviousRow(int lineNumber)
        {
            DataRow previousRow = null;
            var currentLowestLineNumber = Int32.MaxValue;


            foreach (DataRow row in DataTable.Rows)
            {
                if (!int.TryParse(row[0].ToString(), out int lowestLineNumber))
                {
                    throw new Exception("Could not modify line number in dataset");
                }

                if (lowestLineNumber < lineNumber)
                {
                    if (currentLowestLineNumber == Int32.MaxValue || lowestLineNumber > currentLowestLineNumber)
                    {
                        currentLowestLineNumber = lowestLineNumber;
                        previousRow = row;
                    }
                }
            }

            return previousRow;
        }

        /// <summary>
        /// Adds one to every row numbered at or above the threshold, including the anchor row,
        /// which frees that number for a new row.
        /// </summary>
        private void ModifyAllLineNumbersEqualToOrAbove(int lowestLineNumber)
        {
            foreach (DataRow row in DataTable.Rows)
            {
                if (!int.TryParse(row[0].ToString(), out int value))
                {
                    throw new Exception("Could not modify line number in dataset");
                }

                if (value >= lowestLineNumber)
                {
                    row[0] = (value + 1).ToString();
                }
            }
        }

        /// <summary>
        /// True when no row has a larger number; also true for an empty table, or when the top
        /// number is shared by several rows.
        /// </summary>
        private bool IsHighestLineNumber(int lineNumber)
        {
            foreach (DataRow row in DataTable.Rows)
            {
                if (!int.TryParse(row[0].ToString(), out int value))
                {
                    throw new Exception("Could not get line number above in dataset");
                }

                if (value > lineNumber)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// True when no row has a smaller number, with the same behaviour for an empty table and
        /// for ties.
        /// </summary>
        private bool IsLowestLineNumber(int lineNumber)
        {
            foreach (DataRow row in DataTable.Rows)
            {
                if (!int.TryParse(row[0].ToString(), out int value))
                {
                    throw new Exception("Could not get line number above in dataset");
                }

                if (value < lineNumber)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Matches the name without regard to case; a name not present in the table is reported as
        /// not hidden.
        /// </summary>
        public bool IsColumnHidden(string columnName)
        {
            foreach (DataColumn column in DataTable.Columns)
            {
                if (column.ColumnName.ToLowerInvariant().Equals(columnName.ToLowerInvariant()) && column.ColumnMapping == MappingType.Hidden)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns a new list holding every DataRow, each of which still holds the line-number
        /// value in column 0; an empty table gives an empty list.
        /// </summary>
        public IEnumerable<DataRow> GetData(bool includeFirstColumn = false)
        {
            var data = new List<DataRow>();

            if (!HasData)
            {
                return data;
            }

            foreach (DataRow row in DataTable.Rows)
            {
                data.Add(row);
            }

            return data;
        }


        /// <summary>
        /// The actual DataTable column names in table order, after conversion and removal of
        /// duplicates.
        /// </summary>
        private string[] GetColumnNames()
        {
            var columnNames = new List<string>();
            foreach (DataColumn column in DataTable.Columns)
            {
                columnNames.Add(column.ColumnName);
            }
            return columnNames.ToArray();
        }

        /// <summary>
        /// With the default argument, the hidden Int32 line-number column comes first and
        /// FirstColumnIsLineNumber is set; the description and rule setters depend on that flag.
        /// </summary>
        public void CreateDataSetColumns(CSCFileContent cscFileContent, bool insertLineNumberAsFirstColumn = true)
        {
            if (cscFileContent == null || cscFileContent.ColumnNames == null)
            {
                return;
            }

            if (insertLineNumberAsFirstColumn)
            {
                FirstColumnIsLineNumber = true;

                var lineNumberColumn = new DataColumn(LINE_NUMBER_COLUMN_NAME, typeof(System.Int32));
                lineNumberColumn.ColumnMapping = System.Data.MappingType.Hidden;
                DataTable.Columns.Add(lineNumberColumn);
            }
            // Counts how often each raw schema name has appeared, so that repeats get numeric
            // suffixes before conversion: Time, Time, Time becomes Time, Time1, Time2.
            var columnNameDict = new Dictionary<string, int>();
            foreach (var columnName in cscFileContent.ColumnNames)
            {
                var numberOfPreviousSameColumns = 0;
                if (columnNameDict.ContainsKey(columnName))
                {
                    numberOfPreviousSameColumns = columnNameDict[columnName] + 1;
                    columnNameDict[columnName] = numberOfPreviousSameColumns;
                }
                else
                {
                    columnNameDict.Add(columnName, 0);
                }

                var name = numberOfPreviousSameColumns > 0
                    ? columnName + numberOfPreviousSameColumns
                    : columnName;
                // The uniqueness test uses the converted name, so two different raw names that
                // convert to the same name also get a suffix. The loop keeps raising the suffix
                // until the converted name is free.
                while (DataTable.Columns.Contains(GetColumnName(name)))
                {
                    numberOfPreviousSameColumns++;
                    name = columnName + numberOfPreviousSameColumns;
                }
                // Stores the suffix finally used, so the next repeat continues from it.
                columnNameDict[columnName] = numberOfPreviousSameColumns;

                var column = new DataColumn(GetColumnName(name));
                // Hiding depends on the raw schema name: blank names, and the three unused markers
                // in any case, become hidden columns.
                if (string.IsNullOrEmpty(columnName)
                    || columnName.ToLowerInvariant() == DO_NOT_USE_COLUMN_NAME
                    || columnName.ToLowerInvariant() == NO_USE_COLUMN_NAME
                    || columnName.ToLowerInvariant() == NOT_IN_USE_COLUMN_NAME)
                {
                    column.ColumnMapping = MappingType.Hidden;
                }
                DataTable.Columns.Add(column);
            }
        }

        private string GetColumnName(string columnName)
        {
            // Blank names skip the converters and are returned unchanged.
            if (string.IsNullOrEmpty(columnName))
            {
                return columnName;

            }

            // For fuelrules.csv, the raw name holdmin passes the abbreviation step unchanged,
            // becomes the holding alias followed by (minutes), and is then title-cased.
            foreach (var converter in headerConverters)
            {
                columnName = converter.ConvertName(DataTable.TableName, columnName);
            }
            return columnName;
        }
        private string GetColumnDescription(string columnDescription)
        {
            if (string.IsNullOrEmpty(columnDescription))
            {
                return columnDescription;

            }

            // Descriptions are chained in the same way; in the reader's setup, the only converter
            // is the fuel alias converter.
            foreach (var converter in descriptionConverters)
            {
                columnDescription = converter.ConvertDescription(DataTable.TableName, columnDescription);
            }
            return columnDescription;
        }
    }
}
