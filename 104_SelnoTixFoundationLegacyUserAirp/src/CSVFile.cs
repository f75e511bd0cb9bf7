/*
 * Loads a semicolon-separated text file into a DataSet table named "CSVFile", lets callers check
 * and add columns, and writes it back out. loadCSV first reads a companion .csc metadata file
 * whose first five lines hold column names, validation rules, descriptions, sort columns and a
 * data description. It then parses the data file: the header line defines the columns, and each
 * later non-empty line becomes a row that starts with a generated line number. The raw header is
 * kept so saveCSV can write it back, followed by the rows without the line number. loadCSV must
 * run before the table members.
 */
using SelnoTix.Foundation.Legacy.UserAirports.My;
using SelnoTix.Legacy;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;

namespace SelnoTix.Foundation.Legacy.UserAirports
{
    /// <summary>
    /// Each loadCSV call resets the metadata cache and replaces the dataset, so one instance works
    /// on one file at a time; Dispose releases the dataset.
    /// </summary>
    public class CSVFile : IDisposable
    {
        /// <summary>
        /// Null until loadCSV runs; then it holds one table, "CSVFile", whose column 0 is
        /// LineNumber and whose other columns follow the header order.
        /// </summary>
        private DataSet pCSVDataset;
        /// <summary>
        /// The raw header line of the data file, extended by AddColumn; saveCSV writes it verbatim
        /// as the first line.
        /// </summary>
        private string pColumnNames;
        private String pCSVFileName;
        /// <summary>
        /// The metadata column names with "LineNumber" added in front, so index i lines up with
        /// table column i.
        /// </summary>
        private String[] pCSCColumns;
        private String[] pCSCDescription;
        /// <summary>
        /// Starts with an empty entry so that index 1 matches the first data column, as in
        /// pCSCColumns.
        /// </summary>
        private String[] pCSCValidate;
        private String pSortColumn;
        /// <summary>
        /// Cache of the .csc file's lines; ReadCSCFileContent fills it only while it is empty, and
        /// loadCSV clears it so the next file's metadata is read.
        /// </summary>
        private List<String> pCSCLines;
        private string pDataDescription;

        public CSVFile()
        {
            pSortColumn = "";
            pCSCLines = new List<String>();
            pDataDescription = "";
        }

        /// <summary>
        /// Throws before loadCSV, because CSVDataset is still null then.
        /// </summary>
        private DataColumnCollection Columns
        {
            get
            {
                return CSVDataset.Tables["CSVFile"].Columns;
            }
        }

        private String[] CSCColumns
        {
            get
            {
                return pCSCColumns;
            }
        }

        private List<String> CSCLines
        {
            get
            {
                return pCSCLines;
            }
        }

        public String ColumnNames
        {
            get
            {
                return pColumnNames;
            }
        }

        public string DataDescription
        {
            get
            {
                return pDataDescription;
            }
        }

        public DataSet CSVDataset
        {
            get
            {
                return pCSVDataset;
            }
        }

        public String CSVFilename
        {
            get
            {
                return pCSVFileName;
            }
        }

        public String[] CSCDescription
        {
            get
            {
                return pCSCDescription;
            }
        }

        public String SortColumn
        {
            get
            {
                return pSortColumn;
            }
        }


        /// <summary>
        /// Load the specified CSV file into this CSVFile object. All
        /// errors are passed on to the calling function.
        /// </summary>
        /// <param name="FileName"> The name of the cvs file to load </param>
        /// <returns> boolean: True if successful </returns>
        /// <remarks>
        /// </remarks>
        public System.Boolean loadCSV(System.String FileName)
        {
            // The name must be set before the metadata getters run, because ReadCSCFileContent
            // derives the .csc path from it and skips reading when it is empty.
            pCSVFileName = FileName;
            pCSCLines.Clear();

            // Example: the metadata line "ID;Name" gives ["LineNumber","ID","Name"]; with no .csc
            // file the getter returns "" and the result is ["LineNumber",""].
            string x = "LineNumber;" + GetCSCColumnNames();
            pCSCColumns = x.Split(Conversions.ToChar(";"));
            // The leading ";" creates an empty entry 0 for the line-number column, so "r1;r2"
            // becomes ["","r1","r2"].
            x = ";" + GetCSCValidationRules();
            pCSCValidate = x.Split(Conversions.ToChar(";"));
            x = ";" + GetCSCDescriptions();
            pCSCDescription = x.Split(Conversions.ToChar(";"));

            try
            {
                // A .csc file with fewer than four lines gives "" here, not "None"; "None" is used
                // only when reading throws.
                pSortColumn = GetCSCSortColumns();
            }
            catch (Exception ex)
            {
                pSortColumn = "None";
                ex.Data.Clear();
            }

            try
            {
                // Fewer than five metadata lines give an empty description; the fallback text is
                // used only when reading throws.
                pDataDescription = GetCSCDataDescription();
            }
            catch (Exception ex)
            {
                pDataDescription = "No description available for this data format. Double click to add a line below, highlight and press del to delete a line.";
                ex.Data.Clear();
            }

            // Create and load the database
            pCSVDataset = new DataSet();
            // Every other member looks the table up by this name.
            CSVDataset.Tables.Add("CSVFile");
            // If parsing throws, the new dataset keeps the columns and rows that were added before
            // the failure.
            LoadCSVData();

            // The method returns true whenever it returns at all; every failure comes out as an
            // exception instead.
            return true;
        }

        private void LoadCSVData()
        {
            StreamReader srCSV = null;
            try
            {
                srCSV = MyProject.Computer.FileSystem.OpenTextFileReader(this.CSVFilename);
                string line = srCSV.ReadLine();
                // Kept verbatim, so saving reproduces the header exactly, including any repeated
                // names.
                this.pColumnNames = line;
                string[] ColNames = Microsoft.VisualBasic.Strings.Split(line, ";");

                short Index = 0;
                DataColumn col;
                // Add line number
                CSVDataset.Tables["CSVFile"].Columns.Add(new DataColumn("LineNumber", typeof(double)));
                foreach (string ColName in ColNames)
                {
                    // The index suffix keeps column names unique even when the header repeats a
                    // name: "ID;Name;ID" gives "ID[0]", "Name[1]" and "ID[2]".
                    col = new DataColumn(ColName + "[" + Conversions.ToString(Index) + "]");
                    // Rows get an empty string, not DBNull, in this column when they supply no
                    // value for it, for example after AddColumn.
                    col.DefaultValue = string.Empty;
                    try
                    {
                        CSVDataset.Tables["CSVFile"].Columns.Add(col);
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }

                    Index = (short)(Index + 1);
                }

                // Numbering starts at 10 and rises by one for each non-empty line; blank lines are
                // skipped and use no number.
                int LineNumber = 10;
                while (!srCSV.EndOfStream)
                {
                    line = srCSV.ReadLine();
                    if (Microsoft.VisualBasic.Strings.Len(line) > 0)
                    {
                        // The number makes the split line match the table layout: with header
                        // "A;B", the line "x;y" becomes "10;x;y", which gives three fields for
                        // three columns.
                        line = Conversions.ToString(LineNumber) + ";" + line;
                        // Fields are split at every ";" with no quoting, so a value cannot itself
                        // contain a semicolon.
                        ColNames = line.Split(Conversions.ToChar(";"));
                        // Any line whose field count differs from the column count stops the whole
                        // load, whether it has too many fields or too few.
                        if (ColNames.Length > CSVDataset.Tables["CSVFile"].Columns.Count)
                        {
                            // The message lists every field beyond the last table column.
                            throw new Exception("Invalid CSV File format. More data in rows than columns in table. This data in " + CSVFilename + " will be lost:\r\n\r\n" + string.Join(";", ColNames, CSVDataset.Tables["CSVFile"].Columns.Count, ColNames.Length - CSVDataset.Tables["CSVFile"].Columns.Count));
                        }
                        else if (CSVDataset.Tables["CSVFile"].Columns.Count > ColNames.Length)
                        {
                            throw new Exception("File format does not match. No data found for all columns in datarows. Format will be fixed automatically when you save.");
                        }

                        try
                        {
                            // The DataTable converts the text "10" to a double for the LineNumber
                            // column.
                            CSVDataset.Tables["CSVFile"].Rows.Add((object[])ColNames);
                        }
                        catch (ArgumentException ex)
                        {
                            throw ex;
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                        LineNumber = LineNumber + 1;
                    }
                }
                srCSV.Close();
            }
            catch (Exception e1)
            {
                if (srCSV != null)
                    srCSV.Close();
                // The new exception's message is the full text of the original one, including its
                // type and stack trace.
                throw new Exception(e1.ToString());
            }
        }

        /// <summary>
        /// Reads the CSC MetaData file to array list for the CSC filter functions
        /// </summary>
        /// <remarks>
        /// </remarks>
        private void ReadCSCFileContent()
        {
            try
            {
                // The CSC Files are stored with Ansi encoding.
                if (CSCLines.Count == 0 && CSVFilename != "" && System.IO.File.Exists(CSVFilename))
                {
                    string line;
                    // The companion name comes from replacing the file's extension with ".csc".
                    string CSCFilename = System.IO.Path.ChangeExtension(CSVFilename, ".csc");

                    if (System.IO.File.Exists(CSCFilename))
                    {
                        StreamReader srCSV;
                        // Code page 1252 is used when the SpecialTextEncoding setting is on;
                        // otherwise Encoding.Default is used.
                        if (PPS2CBSettings.SpecialTextEncoding)
                        {
                            srCSV = new StreamReader(CSCFilename, Encoding.GetEncoding(1252));
                        }
                        else
                        {
                            srCSV = new StreamReader(CSCFilename, Encoding.Default);
                        }

                        try
                        {
                            line = srCSV.ReadLine();
                            while (line != null)
                            {
                                CSCLines.Add(line);
                                line = srCSV.ReadLine();
                            }
                            srCSV.Close();
                            srCSV = null;
                        }
                        catch (Exception e)
                        {
                            // Lines read before the failure stay in CSCLines, so later getters do
                            // not retry the read.
                            throw new Exception("Error reading CSC Metadata file for " + CSVFilename, e);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
        }

        /// <summary>
        ///  Get the line with the ColumnNames for the CSC Filter
        /// </summary>
        /// <returns>A string containing the column names</returns>
        /// <remarks>
        /// </remarks>
        private String GetCSCColumnNames()
        {
            string functionReturnValue = "";
            try
            {
                // ReadCSCFileContent returns at once when lines are already cached, so the five
                // getters share a single read.
                ReadCSCFileContent();
                if (CSCLines.Count > 0)
                {
                    // Stays "" when the .csc file is missing or empty.
                    functionReturnValue = CSCLines[0];
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Gets the validation rules for the Columns for the CSC Filter
        /// </summary>
        /// <returns> A String containing a string of validation rules</returns>
        /// <remarks>
        /// </remarks>
        private String GetCSCValidationRules()
        {
            string functionReturnValue = "";

            try
            {
                ReadCSCFileContent();
                if (CSCLines.Count > 1)
                {
                    functionReturnValue = CSCLines[1];
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }

            return functionReturnValue;
        }

        /// <summary>
        /// Gets the descriptions for the Columns for the CSC Filter
        /// </summary>
        /// <returns> A String containing a string of the descriptions of the fields for errormessages</returns>
        /// <remarks>
        /// </remarks>
        private String GetCSCDescriptions()
        {
            string functionReturnValue = "";
            try
            {
                ReadCSCFileContent();
                if (CSCLines.Count > 2)
                {
                    functionReturnValue = CSCLines[2];
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Gets the sortcolumn for this dataset
        /// </summary>
        /// <returns> A string containing sortcolumns</returns>
        /// <remarks>
        /// </remarks>
        private String GetCSCSortColumns()
        {
            string functionReturnValue = "";
            try
            {
                ReadCSCFileContent();
                if (CSCLines.Count > 3)
                {
                    functionReturnValue = CSCLines[3];
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Gets the description for this dataset
        /// </summary>
        /// <returns> A string containing dataset description</returns>
        /// <remarks>
        /// </remarks>
        private String GetCSCDataDescription()
        {
            string functionReturnValue = "";
            try
            {
                ReadCSCFileContent();
                if (CSCLines.Count > 4)
                {
                    functionReturnValue = CSCLines[4];
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Return the dataset so that a PPSData object can be built
        /// </summary>
        /// <returns> A dataset with data from the CSV file</returns>
        public DataSet GetDataSet()
        {
            try
            {
                // Returns the same instance the class holds, so changes a caller makes to it are
                // what saveCSV writes.
                return this.CSVDataset;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
        }

        /// <summary>
        /// Only internal: SetDataset, Usually not accessible
        /// </summary>
        /// <param name="Data"> A dataset is provided</param>
        /// <remarks></remarks>
        internal void SetDataSet(DataSet Data)
        {
            try
            {
                // saveCSV, ContainsColumn and AddColumn look for a table named "CSVFile" here, and
                // saveCSV skips its column 0.
                pCSVDataset = Data;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
        }

        /// <summary>
        /// Save csv data in CSvFilename
        /// </summary>
        public void saveCSV()
        {
            // Writes to the file last passed to loadCSV.
            saveCSV(this.CSVFilename);
        }

        /// <summary>
        /// Saves the CSV file with filename FileName
        /// </summary>
        /// <param name="FileName"> Saves a csv file</param>
        /// <remarks>
        /// </remarks>
        public void saveCSV(System.String FileName)
        {
            // Rename existing file so we can restore if something goes wrong
            if (MyProject.Computer.FileSystem.FileExists(FileName))
            {
                var fileInfo = new System.IO.FileInfo(FileName);

                // An older .old backup is deleted first because FileInfo.MoveTo throws when the
                // target already exists.
                if (MyProject.Computer.FileSystem.FileExists(FileName + ".old"))
                    MyProject.Computer.FileSystem.DeleteFile(FileName + ".old");
                // After a successful save, this .old copy stays in place.
                fileInfo.MoveTo(FileName + ".old");
            }

            try
            {
                StreamWriter srCSV = MyProject.Computer.FileSystem.OpenTextFileWriter(FileName, false);
                try
                {
                    // The header is written from pColumnNames, so it shows the names without the
                    // "[i]" suffixes that the table columns carry.
                    srCSV.WriteLine(ColumnNames);

                    // Missing values stored as DBNull.Value are written as empty fields.
                    foreach (DataRow row in CSVDataset.Tables["CSVFile"].Rows)
                    {
                        // Since the first column is a generated sequence number we skip it
                        for (short col = 1; col <= CSVDataset.Tables["CSVFile"].Columns.Count - 1; col++)
                        {
                            // Example: the row (10, "x", DBNull) in a table with two data columns
                            // is written as "x;" followed by CRLF.
                            if (row[col].Equals(DBNull.Value) == false)
                                srCSV.Write(row[col]);
                            if (col < CSVDataset.Tables["CSVFile"].Columns.Count - 1)
                                srCSV.Write(";");
                        }
                        // Every row ends in CRLF, whatever the platform.
                        srCSV.Write("\r\n");
                    }
                }
                catch (Exception e)
                {
                    srCSV.Close();
                    throw e;
                }
                srCSV.Close();
            }
            catch (Exception e)
            {
                // Restore: the partly written file is deleted and the backup is moved back; when
                // no earlier file existed, only the deletion happens.
                var fileInfo = new System.IO.FileInfo(FileName + ".old");
                // Restore
                if (MyProject.Computer.FileSystem.FileExists(FileName))
                    MyProject.Computer.FileSystem.DeleteFile(FileName);
                if (fileInfo.Exists)
                    fileInfo.MoveTo(FileName);

                // Callers receive this wrapper, with the original failure as its InnerException.
                throw new Exception("Failed to save file: " + FileName, e);
            }
        }

        /// <summary>
        /// Checks if ColumnName is a column in the datafile
        /// </summary>
        public bool ContainsColumn(string ColumnName)
        {
            // Matches case-insensitively against the whole caption or, when the caption has a
            // "[...]" suffix, against the trimmed text before "["; "name" matches "Name[1]", and
            // "LineNumber" also matches.
            bool functionReturnValue = false;
            try
            {
                foreach (DataColumn col in Columns)
                {
                    if (col.Caption.ToLower() == ColumnName.ToLower())
                    {
                        functionReturnValue = true;
                        break;
                    }
                    else if (col.Caption.IndexOf("[") >= 0 && col.Caption.IndexOf("]") >= 0)
                    {
                        if ((col.Caption.Substring(0, col.Caption.IndexOf("[")).Trim().ToLower() == ColumnName.ToLower()))
                        {
                            functionReturnValue = true;
                            break;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                throw new System.Exception(e.ToString());
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Adds a column to the datafile
        /// </summary>
        public void AddColumn(string ColumnName)
        {
            try
            {
                // Does nothing when there is no dataset or no "CSVFile" table yet.
                if (this.CSVDataset != null)
                {
                    if (this.CSVDataset.Tables["CSVFile"] != null)
                    {
                        // Count includes the LineNumber column, so Count - 1 equals the number of
                        // data columns and continues the load-time index: with ten data columns
                        // the new one gets the suffix "[10]".
                        int ColNo = this.CSVDataset.Tables["CSVFile"].Columns.Count - 1;
                        DataColumn col = new DataColumn(ColumnName + "[" + Conversions.ToString(ColNo) + "]");
                        // Existing rows get an empty string in the new column.
                        col.DefaultValue = string.Empty;
                        try
                        {
                            CSVDataset.Tables["CSVFile"].Columns.Add(col);
                            // Adding the name to pColumnNames keeps the saved header in step with
                            // the table's data columns.
                            if (string.IsNullOrEmpty(this.pColumnNames))
                            {
                                this.pColumnNames = this.pColumnNames + ColumnName;
                            }
                            else
                            {
                                this.pColumnNames = this.pColumnNames + ";" + ColumnName;
                            }
                        }
                        catch (Exception ex)
                        {
                            throw ex;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
        }

        // IDisposable
        public void Dispose()
        {
            if (pCSVDataset != null)
                pCSVDataset.Dispose();
        }
    }
}
