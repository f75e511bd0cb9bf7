/*
 * Checks mapping CrewRecord objects to semicolon-separated files through CsvMapper, which uses
 * column indexes, header names and per-column converters. Covered here: writing, appending and
 * reading files, strict versus error-tolerant reads, the adapter wrapper, and the value
 * converters. Also covered are integrity checks and repair against a .csc header file and a
 * template, and a fixed-width writer laid out by XML. Each test instance works in its own
 * temporary directory, which Dispose deletes recursively.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Enums;
using SelnoTix.Foundation.PelroVo.Exceptions;
using Xunit;

namespace SelnoTix.Tests.PelroVo
{
    public class PelroVoCsvTests : IDisposable
    {
        /// <summary>
        /// The properties cover string, int, double, bool and list columns, so each kind of
        /// conversion gets exercised.
        /// </summary>
        public class CrewRecord
        {
            public string Name { get; set; }
            public int Duty { get; set; }
            public double Hours { get; set; }
            public bool Active { get; set; }
            public List<DayOfWeek> Days { get; set; }
        }

        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "pelrovo-" + Guid.NewGuid().ToString("N"));

        public PelroVoCsvTests() { Directory.CreateDirectory(m_Dir); }
        public void Dispose() { Directory.Delete(m_Dir, true); }

        /// <summary>
        /// Text is written only when given, so the helper can also just name a path that the code
        /// under test creates.
        /// </summary>
        string File(string name, string text = null)
        {
            var path = Path.Combine(m_Dir, name);
            if (text != null) System.IO.File.WriteAllText(path, text);
            return path;
        }

        /// <summary>
        /// A fresh mapper is built on each call, so the tests that add column 4 do not change the
        /// mapper other tests use. Column 3 needs BooleanConverter to read Active.
        /// </summary>
        static CsvMapper<CrewRecord> Mapper()
        {
            var mapper = new CsvMapper<CrewRecord>();
            mapper.SetMapping(0, x => x.Name, "Name");
            mapper.SetMapping(1, x => x.Duty, "Duty");
            mapper.SetMapping(2, x => x.Hours, "Hours");
            mapper.SetMapping(3, x => x.Active, "Active");
            mapper.setConverter(3, ASCSVHelper.BooleanConverter);
            return mapper;
        }

        [Fact]
        public void CsvFileIsWrittenAppendedAndMappedBackOntoObjects()
        {
            var path = File("crew.csv");
            var mapper = Mapper();
            mapper.SetMapping(4, x => x.Days, "Days");
            mapper.setConverter(4, ASCSVHelper.WeekDaysConverter);
            var days = new List<DayOfWeek> { DayOfWeek.Monday, DayOfWeek.Sunday };
            // createCsvFile writes the header row from the mapping names, then one row per record.
            ASCSVHelper.createCsvFile(path, mapper, new List<CrewRecord>
            {
                new CrewRecord { Name = "Hansen", Duty = 3, Hours = 8, Active = true, Days = days },
                new CrewRecord { Name = "Moreau", Duty = 1, Hours = 0, Active = false, Days = days }
            });
            // Silva's Active is never set and stays false, which the read below confirms.
            ASCSVHelper.appendToCsvFile(path, mapper, new CrewRecord { Name = "Silva", Duty = 2, Hours = 12, Days = days });

            var read = ASCSVHelper.readCsvFile(path, mapper);

            Assert.StartsWith("Name;Duty;Hours;Active;", System.IO.File.ReadAllText(path));
            Assert.Equal(new[] { "Hansen", "Moreau", "Silva" }, read.Select(r => r.Name));
            Assert.Equal(new[] { 3, 1, 2 }, read.Select(r => r.Duty));
            Assert.Equal(new[] { 8.0, 0, 12 }, read.Select(r => r.Hours));
            Assert.Equal(new[] { true, false, false }, read.Select(r => r.Active));
            // The day list survives the round trip through WeekDaysConverter.
            Assert.All(read, r => Assert.Equal(days, r.Days));
        }

        [Fact]
        public void AdapterPutsGetsAndAppendsItsFile()
        {
            var adapter = new ASCSVAdapterBase<CrewRecord>(Mapper(), File("adapter.csv"));
            adapter.PutData(new[] { new CrewRecord { Name = "Okafor", Duty = 4, Hours = 6.25, Active = true } });
            adapter.appendToCsvFile(new CrewRecord { Name = "Lind", Duty = 5 });

            var data = adapter.GetData().ToList();

            Assert.Equal(new[] { "Okafor", "Lind" }, data.Select(r => r.Name));
            Assert.Equal(6.25, data[0].Hours);
            Assert.Equal(5, data[1].Duty);
        }

        [Fact]
        public void StrictReadsRejectBadValuesAndShortRowsTolerantReadsKeepTheRow()
        {
            // "x" cannot be read as the int Duty, and "y" is the Active value.
            var badNumber = File("bad.csv", "Name;Duty;Hours;Active\nHansen;x;8;y\n");
            var shortRow = File("short.csv", "Name;Duty;Hours;Active\nHansen;3\n");

            Assert.Throws<ASCSVParsingException>(() => ASCSVHelper.readCsvFile(badNumber, Mapper()));
            // The separator and tolerant flag are passed explicitly. The tolerant read keeps the
            // row and leaves the unreadable Duty at 0.
            Assert.Equal(0, ASCSVHelper.readCsvFile(badNumber, Mapper(), ';', true).Single().Duty);
            // A row with two fields against four mapped columns is reported as a malformed file,
            // not as a parsing error.
            Assert.Throws<ASCSVMalformedFileException>(() => ASCSVHelper.readCsvFile(shortRow, Mapper()));
            var adapter = new ASCSVAdapterBase<CrewRecord>(Mapper(), shortRow);
            Assert.Throws<ASCSVMalformedFileException>(() => adapter.GetData());
            // Once tolerant, the adapter fills the columns that are present. Duty becomes 3 and
            // the missing Hours stays 0.
            adapter.ErrorTolerant = true;
            var row = adapter.GetData().Single();
            Assert.Equal(3, row.Duty);
            Assert.Equal(0, row.Hours);
        }

        [Fact]
        public void AppendIsRefusedWhenTheMapperHasMoreColumnsThanTheFile()
        {
            // The file has two columns while the mapper has four.
            var path = File("narrow.csv", "Name;Duty\nHansen;3");

            var ex = Assert.Throws<PelroVoMappingException>(() => ASCSVHelper.appendToCsvFile(path, Mapper(), new CrewRecord()));

            Assert.Contains("3", ex.Message);
            // The file text is unchanged, so the column check happens before anything is appended.
            Assert.Equal("Name;Duty\nHansen;3", System.IO.File.ReadAllText(path));
        }

        [Fact]
        public void ConvertersParseAndWriteBackTheFileFormats()
        {
            // Six digits are read as yyMMdd, so "990131" becomes 31 January 2099.
            Assert.Equal(new DateTime(2099, 1, 31), ASCSVHelper.DateTimeConverter.Convert("990131"));
            // The end-of-date converter reads an eight-digit date and sets the time to 23:59:59.
            Assert.Equal(new DateTime(2024, 1, 31, 23, 59, 59), ASCSVHelper.DateTimeEndOfDateConverter.Convert("20240131"));
            // ConvertBack writes twelve digits, yyyyMMddHHmm: 14:05 on 31 January 2024 gives
            // "202401311405".
            Assert.Equal("202401311405", ASCSVHelper.DateTimeConverter.ConvertBack(new DateTime(2024, 1, 31, 14, 5, 0)));
            // Month 13 is rejected with a mapping exception.
            Assert.Throws<PelroVoMappingException>(() => ASCSVHelper.DateTimeConverter.Convert("20241399"));
            // "930" is read as 9:30 without a leading zero, and ConvertBack also writes it without
            // one.
            Assert.Equal(new TimeSpan(9, 30, 0), ASCSVHelper.MilitaryTimeConverter.Convert("930"));
            Assert.Equal("930", ASCSVHelper.MilitaryTimeConverter.ConvertBack(new TimeSpan(9, 30, 0)));
            // Days are numbered 1 for Monday through 7 for Sunday. They are read space-separated
            // and written back comma-separated.
            var days = (List<DayOfWeek>)ASCSVHelper.WeekDaysConverter.Convert("1 3 7");
            Assert.Equal(new List<DayOfWeek> { DayOfWeek.Monday, DayOfWeek.Wednesday, DayOfWeek.Sunday }, days);
            Assert.Equal("1,3,7", ASCSVHelper.WeekDaysConverter.ConvertBack(days));
            Assert.Throws<ASCSVInvalidDataException>(() => ASCSVHelper.ConvertWeekOfDayString("18"));
            // For an empty field, the default-false converter gives false while BooleanConverter
            // gives true.
            Assert.Equal(false, ASCSVHelper.BooleanDefaultFalseConverter.Convert(""));
            Assert.Equal(true, ASCSVHelper.BooleanConverter.Convert(""));
            // Text that is not a number gives null instead of throwing.
            Assert.Null(ASCSVHelper.NullableIntConverter().Convert("n/a"));
            // A blank date and an empty nullable double both convert back to an empty string.
            Assert.Equal("", ASCSVHelper.DateTimeConverter.ConvertBack(ASCSVHelper.DateTimeConverter.Convert(" ")));
            Assert.Equal("", ASCSVHelper.NullableDoubleConverter().ConvertBack(ASCSVHelper.NullableDoubleConverter().Convert("")));
        }

        [Fact]
        public void IntegrityCheckGradesMissingFilesAndShortRows()
        {
            // The .csc file holds the expected header. The third line of the data file has only
            // two fields.
            var csc = File("crew.csc", "A;B;C");
            var csv = File("crew.csv", "A;B;C\nx;y;z\nq;r\n");

            var shortRow = ASCSVHelper.CheckForValidCSVData(csv, csc, 3);
            // The data file does not exist yet.
            var missing = ASCSVHelper.CheckForValidCSVData(File("none.csv"), csc, 3);

            // A short row is graded as needing manual repair. A missing file is graded as
            // repairable automatically.
            Assert.Equal(CSVIntegrityEnum.ErrorsManualRepairable, shortRow.Severity);
            // The file path is removed first so that digits in the temporary name cannot satisfy
            // the check.
            Assert.Contains("3", shortRow.Message.Replace(csv, ""));
            Assert.Equal(CSVIntegrityEnum.ErrorsAutoRepairable, missing.Severity);
            Assert.Contains("none.csv", missing.Message);
        }

        [Fact]
        public void RepairCopiesTheTemplatePadsShortRowsAndDropsEmptyLines()
        {
            var csc = File("crew.csc", "A;B;C");
            var template = File("template.csv", "A;B;C\nx;y;z\n\nq;r\n");
            var csv = File("crew.csv");

            // The log lists Create and then Modify for the same file, each entry indented by two
            // spaces and separated by \n.
            var log = ASCSVHelper.IntegrityRepairing(csv, csc, template, 3);

            Assert.Equal("  Create: " + csv + "\n  Modify: " + csv, log);
            // The template's empty line is dropped and "q;r" is padded with one ';' to make three
            // fields.
            Assert.Equal(new[] { "A;B;C", "x;y;z", "q;r;" }, System.IO.File.ReadAllLines(csv));
            // The file as it was before modification is kept with an .old suffix.
            Assert.True(System.IO.File.Exists(csv + ".old"));
            Assert.Equal(CSVIntegrityEnum.NoErrors, ASCSVHelper.CheckForValidCSVData(csv, csc, 3).Severity);
        }

        [Fact]
        public void ValuesStayUnderTheirHeadersAndShortRowsSurviveTheRepair()
        {
            // Column 1 is left unmapped, and the name contains the separator.
            var mapper = new CsvMapper<CrewRecord>();
            mapper.SetMapping(0, x => x.Name, "Name");
            mapper.SetMapping(2, x => x.Duty, "Duty");
            var adapter = new ASCSVAdapterBase<CrewRecord>(mapper, File("gap.csv"));
            adapter.PutData(new[] { new CrewRecord { Name = "Moreau; Anne", Duty = 4 } });
            var row = adapter.GetData().Single();
            // The ';' inside the name does not split the field, and Duty is still read from column
            // 2 past the empty column 1.
            Assert.Equal(("Moreau; Anne", 4), (row.Name, row.Duty));

            var csv = File("crew.csv", "A;B;C\nx;y;z\nq\n");
            ASCSVHelper.IntegrityRepairing(csv, File("crew.csc", "A;B;C"), File("template.csv", "A;B;C"), 3);
            // The existing file is repaired rather than replaced by the header-only template, and
            // "q" is padded with two ';' to make three fields.
            Assert.Equal(new[] { "A;B;C", "x;y;z", "q;;" }, System.IO.File.ReadAllLines(csv));
        }

        [Fact]
        public void FixedWidthWriterPlacesColumnsByTheXmlLayout()
        {
            // Code fills positions 1–4 and Qty fills positions 5–7, right-justified.
            var layout = "<Export><WriteFixedWidth StartAt=\"1\"><Position Name=\"Code\" Start=\"1\" Length=\"4\"/>" +
                         "<Position Name=\"Qty\" Start=\"5\" Length=\"3\" Justification=\"Right\"/></WriteFixedWidth></Export>";
            // The table gets one column per Position, in layout order, so each row takes its
            // values in that order.
            var table = ASFixedWidthWriter.CreateDataTable(new MemoryStream(Encoding.UTF8.GetBytes(layout)));
            table.Rows.Add("AB", "7");
            table.Rows.Add("WXYZ", "123");
            var output = new MemoryStream();

            ASFixedWidthWriter.WriteFixedWidth(new MemoryStream(Encoding.UTF8.GetBytes(layout)), table, output);

            // "AB" is padded to four characters and "7" is right-justified in three, giving "AB" +
            // 4 spaces + "7". Each row ends with a newline, which leaves a trailing empty element
            // after the split. Trimming '\r' accepts either line ending.
            Assert.Equal(new[] { "AB    7", "WXYZ123", "" }, Encoding.UTF8.GetString(output.ToArray()).Split('\n').Select(l => l.TrimEnd('\r')));
        }
    }
}
