/*
 * Finds the CSV data files that the data editor may show, and loads one of them into an
 * IPPS8DataSet. The schema for a data file comes from a matching .csc file, which is parsed once
 * and cached by full path in CscFileContentList. ReadCsvData loads the schema and waits until the
 * data file is readable. It then collects the data lines, builds columns through the name and
 * description converters, and fills the rows with generated line numbers. Both files are read with
 * one encoding, chosen from a global setting.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SelnoTix.DataEditor.DataReader.Converters;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using ConfigurationUtilities;

namespace SelnoTix.DataEditor.DataReader
{
    public class CsvFileReader
    {
        private const string CSCFIELDSEPARATOR = ";";
        private const string CSVFIELDSEPARATOR = ";";


        private IUser User { get; }


        public CsvFileReader(IUser user, FeaturesSettings featureSettings)
        {
            User = user;
            FeatureSettings = featureSettings;
            CscFileContentList = new Dictionary<string, CSCFileContent>();
        }


        /// <summary>
        /// The schema cache is keyed by the full path of each .csc file; it is public and settable,
        /// so callers can share or replace it.
        /// </summary>
        public Dictionary<string, CSCFileContent> CscFileContentList { get; set; }
        private FeaturesSettings FeatureSettings { get; }


        public IEnumerable<ASFileName> GetAllCsvFileNames()
        {
            // The list file named by CSVCSVFileName holds one data file name per line, and its
            // path is resolved for the current user.
            var csvFilePath = MFileLocationsManager.Instance().GetCSVFilePath(User, MFileLocationsManager.Instance().CSVCSVFileName());

            var csvFileNames = new List<ASFileName>();
            if (string.IsNullOrEmpty(csvFilePath)) { return csvFileNames; }

            var csvFileInfo = new FileInfo(csvFilePath);
            if (!csvFileInfo.Exists) { return csvFileNames; }

            var fileContent = File.ReadAllText(csvFileInfo.FullName);
            if (string.IsNullOrEmpty(fileContent)) { return csvFileNames; }

            var reader = new StringReader(fileContent);
            var line = reader.ReadLine();
            while (line != null)
            {
                if (string.IsNullOrEmpty(line))
                {
                    line = reader.ReadLine();
                    continue;
                }

                var csvFileName = line;
                // Keeps only the text after the first backslash when that backslash is past the
                // first character and text follows it, so data\stdfuel.csv becomes stdfuel.csv.
                if (csvFileName.IndexOf("\\", StringComparison.Ordinal) > 0
                    && csvFileName.Length > csvFileName.IndexOf("\\", StringComparison.Ordinal) + 1)
                {
                    csvFileName = csvFileName.Substring(csvFileName.IndexOf("\\", StringComparison.Ordinal) + 1);
                }

                // Without feature settings every line is skipped, so the result is empty.
                if (FeatureSettings == null)
                {
                    line = reader.ReadLine();
                    continue;
                }

                // A file is listed if it is visible or editable in the data editor; only files
                // that are neither are dropped.
                if (!FeatureSettings.IsDataEditorCsvVisible(csvFileName) && !FeatureSettings.IsDataEditorCsvEditable(csvFileName))
                {
                    line = reader.ReadLine();
                    continue;
                }

                var configFilePath = MFileLocationsManager.Instance().GetCSVFilePath(User, csvFileName);
                if (string.IsNullOrEmpty(configFilePath))
                {
                    line = reader.ReadLine();
                    continue;
                }

                csvFileNames.Add(new ASFileName(configFilePath));
                line = reader.ReadLine();
            }

            return csvFileNames;
        }

        public IPPS8DataSet ReadCsvData(ASFileName fileName, bool firstLineIsHeader = true)
        {
            var cscFileContent = ReadCSCFileContent(fileName);

            // Waits on the lock helper with the value 1500; if the file is still reported locked,
            // the helper's message becomes the exception text.
            var fileLockStatus = new SelnoTix.Utility.ASIoUtility.FileLockHelper.FileLockHelper().AwaitFileReadUnlocked(fileName.Path, 1500);
            if (fileLockStatus.FileLockStatus == SelnoTix.Utility.ASIoUtility.FileLockHelper.EFileLockStatus.FileIsLocked)
            {
                throw new Exception(fileLockStatus.Message);
            }

            var encoding = GetEncoding();
            var data = new List<string>();
            using (var sr = new StreamReader(fileName.Path, encoding))
            {
                var firstLine = true;

                var line = sr.ReadLine();
                while (line != null)
                {
                    if (firstLine)
                    {
                        firstLine = false;

                        if (firstLineIsHeader)
                        {
                            line = sr.ReadLine();
                            continue;
                        }
                    }

                    data.Add(line);
                    line = sr.ReadLine();
                }
            }

            // The table is named after the data file's name, which is what the fuel alias
            // converter compares against stdfuel.csv and fuelrules.csv.
            var dataSet = CreateDataSet(fileName.FileName, cscFileContent);
            FillDataSet(dataSet, data);

            return dataSet;
        }


        private IPPS8DataSet CreateDataSet(string tableName, CSCFileContent cscFileContent)
        {
            // Name converters run in this order on each column name: abbreviation fixes, then fuel
            // aliases, then title casing of the result. The same fuel converter is also the only
            // description converter.
            var abbreviationConverter = new AbbreviationConverter();
            var titlecaseConverter = new TitleCaseConverter();
            var fuelNameConverter = FuelAliasConverter.CreateFromConfig(ConfigurationHelper.GetConfiguration(User));

            var dataSet = new PPS8DataSet(
                tableName,
                new IColumnNameConverter[]
                {
                    abbreviationConverter,
                    fuelNameConverter,
                    titlecaseConverter,
                },
                new FuelAliasConverter[]
                {
                    fuelNameConverter,
                });
            // Without a schema the set has no columns, so FillDataSet adds no rows.
            if (cscFileContent == null)
            {
                return dataSet;
            }
            // Columns must exist before descriptions and rules are assigned. Those setters read
            // FirstColumnIsLineNumber, which CreateDataSetColumns sets, to add an entry for the
            // hidden line-number column; without it, the lists fall one short of the column count.
            dataSet.CreateDataSetColumns(cscFileContent);
            dataSet.Description = cscFileContent.DataDescription;
            dataSet.ColumnDescriptions = cscFileContent.ColumnDescriptions;
            dataSet.ValidationRules = cscFileContent.ValidationRules;
            dataSet.SortColumns = cscFileContent.SortColumns;
            return dataSet;
        }

        private void FillDataSet(IPPS8DataSet dataSet, List<string> lines)
        {
            if (dataSet == null || !dataSet.ColumnNames.Any() || lines == null)
            {
                return;
            }

            // Line numbers start at 10 and rise by one for each non-empty line, so three data
            // lines get 10, 11 and 12.
            var rowNumber = 10;
            foreach (var line in lines)
            {
                if (line.Length <= 0)
                {
                    continue;
                }

                // The line number is prepended as the first field, which fills the hidden
                // line-number column: line A;B becomes 10, A, B. More fields than columns throws
                // an exception.
                var rowData = (rowNumber.ToString() + CSVFIELDSEPARATOR + line).Split(new[] { CSVFIELDSEPARATOR }, StringSplitOptions.None);
                if (rowData.Count() > dataSet.ColumnNames.Count())
                {
                    throw new Exception("Data mismatch");
                }
                dataSet.AddRow(rowData.ToArray());
                rowNumber += 1;
            }
        }

        /// <summary>
        /// The schema is taken from the configuration directory under the data file's name with
        /// its extension changed to ".csc". Returns null when that file does not exist.
        /// </summary>
        private CSCFileContent ReadCSCFileContent(ASFileName csvFileName)
        {
            var fileInfo = new FileInfo(Path.Combine(MFileLocationsManager.Instance().ProgramDataConfigurationDir(), Path.ChangeExtension(csvFileName.FileName, ".csc")));
            if (!fileInfo.Exists)
            {
                return null;
            }
            // A cached schema is used instead of the file on disk, so changes to a .csc file after
            // its first read are not seen by this reader.
            if (CscFileContentList.ContainsKey(fileInfo.FullName))
            {
                return CscFileContentList[fileInfo.FullName];
            }

            var encoding = GetEncoding();
            var data = new List<string>();
            using (var sr = new StreamReader(fileInfo.FullName, encoding))
            {
                var line = sr.ReadLine();
                while (line != null)
                {
                    data.Add(line);
                    line = sr.ReadLine();
                }
            }

            var cscFileContent = new CSCFileContent();

            // The schema layout is positional: names, validation rules, column descriptions, sort
            // columns, then the table description. A missing line gives an empty string, which
            // still splits into a single empty entry.
            var line1 = GetDataLine(data, 0);
            cscFileContent.ColumnNames = line1.Split(new[] { CSCFIELDSEPARATOR }, StringSplitOptions.None).ToList();

            var line2 = GetDataLine(data, 1);
            cscFileContent.ValidationRules = line2.Split(new[] { CSCFIELDSEPARATOR }, StringSplitOptions.None).ToList();

            var line3 = GetDataLine(data, 2);
            cscFileContent.ColumnDescriptions = line3.Split(new[] { CSCFIELDSEPARATOR }, StringSplitOptions.None).ToList();

            var line4 = GetDataLine(data, 3);
            cscFileContent.SortColumns = line4;

            var line5 = GetDataLine(data, 4);
            cscFileContent.DataDescription = line5;

            if (!CscFileContentList.ContainsKey(fileInfo.FullName))
            {
                CscFileContentList.Add(fileInfo.FullName, cscFileContent);
            }
            return cscFileContent;

        }

        private string GetDataLine(List<string> dataLines, int lineIndex)
        {
            if (dataLines == null || !dataLines.Any())
            {
                return string.Empty;
            }

            if (dataLines.Count < lineIndex + 1)
            {
                return string.Empty;
            }

            // An index that is out of range gives an empty string, and every double-quote
            // character is removed from the line.
            return dataLines[lineIndex].Replace("\"", "");
        }

        /// <summary>
        /// Uses Windows code page 1252 when the special text encoding setting is on, and the
        /// platform default encoding otherwise.
        /// </summary>
        private Encoding GetEncoding()
        {
            var encoding = Encoding.Default;
            if (PPS2CBSettings.SpecialTextEncoding)
            {
                encoding = Encoding.GetEncoding(1252);
            }
            return encoding;
        }
    }
}
