/*
 * Tests the legacy user-airport loader and the CSV file class against semicolon-separated files in
 * a temporary folder that belongs to one test instance. The constructor creates the folder and
 * Dispose deletes it with its contents, so no files are left between tests. WriteCsv writes the
 * same header before the given rows into userapt.csv in that folder, replacing any earlier
 * content. The tests cover parsing, the field-count failure, the record's text line, metadata read
 * from a companion .csc file, and the backup made on save.
 */
using System;
using System.IO;
using SelnoTix.Foundation.Legacy.UserAirports;
using Xunit;

namespace SelnoTix.Tests.UserAirports104
{
    public class UserAirportTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so the Guid in the name gives each test its
        /// own folder; format "N" leaves out the hyphens.
        /// </summary>
        private readonly string m_Dir = Path.Combine(Path.GetTempPath(), "uapt-" + Guid.NewGuid().ToString("N"));

        public UserAirportTests()
        {
            Directory.CreateDirectory(m_Dir);
        }

        public void Dispose()
        {
            Directory.Delete(m_Dir, true);
        }

        private string WriteCsv(params string[] rows)
        {
            string path = Path.Combine(m_Dir, "userapt.csv");
            File.WriteAllText(path, "ID;Name;Lat;Lon;Var;Elev;RwyL;Iata;Remarks;Fir\r\n" + string.Join("\r\n", rows) + "\r\n");
            return path;
        }

        // Rows in UserAptColumns order become airports; rows without a position are skipped.
        [Fact]
        public void LoadReadsAirportsAndSkipsRowsWithoutPosition()
        {
            string path = WriteCsv("eddx;Test Field;N52:30.5;E013:15.0;3;120;2500;txl;note;EDWW",
                                   "edzz;No Position;;E013:15.0;x;0;0;;;EDWW");
            var airports = clsUserAptFile.Load(path);

            var apt = Assert.Single(airports);
            // The ID and IATA code are written in lower case in the file and come back in upper
            // case.
            Assert.Equal("EDDX", apt.ID);
            Assert.Equal("TXL", apt.Iata);
            // N52:30.5 is 52 + 30.5/60 = 52.508333 degrees and E013:15.0 is 13 + 15/60 = 13.25;
            // both are compared to four decimal places.
            Assert.Equal(52.508333, apt.Position.Latitude, 4);
            Assert.Equal(13.25, apt.Position.Longitude, 4);
            Assert.Equal((short)3, apt.Var);
            Assert.Equal("EDWW", apt.Fir);
            // A file that does not exist gives an empty list, not an exception.
            Assert.Empty(clsUserAptFile.Load(Path.Combine(m_Dir, "missing.csv")));
        }

        [Fact]
        public void RowWithTooManyFieldsFailsTheLoad()
        {
            string path = WriteCsv("EDDX;T;N52:30;E013:15;0;0;0;;;EDWW;extra");
            var ex = Assert.Throws<Exception>(() => clsUserAptFile.Load(path));
            Assert.Equal("PPSData - clsNAVData", ex.Message);
        }

        // The record's text line takes the latitude and longitude from the DMS position text.
        [Fact]
        public void RecordTextHoldsIdAndPosition()
        {
            // The longitude is negative, so the text shows W; 52.5 degrees is 52 degrees and 30.0
            // minutes.
            var apt = new clsUserAptData("EDDX", "Field", 52.5f, -13.25f, 2, "120", "2500", "TXL", "", "EDWW");
            string text = apt.ToString();
            Assert.StartsWith("EDDX   FieldN52:30.0W013:15.0", text);
        }

        // The column descriptions come from the .csc beside each loaded file, whatever the case of its extension.
        [Fact]
        public void EachLoadReadsTheMetadataOfItsOwnFile()
        {
            string path = WriteCsv("EDDX;T;N52:30;E013:15;0;0;0;;;EDWW");
            File.WriteAllText(Path.ChangeExtension(path, ".csc"), "ID;Name\r\n;\r\nIdent;Airport name\r\n");
            string upper = Path.Combine(m_Dir, "other.CSV");
            // This file has an upper-case extension and no .csc beside it.
            File.WriteAllText(upper, "ID;Name\r\nEDDY;U\r\nEDDZ;V\r\n");
            var csv = new CSVFile();
            csv.loadCSV(path);
            Assert.Equal("Airport name", csv.CSCDescription[2]);

            csv.loadCSV(upper);
            // Every description is empty after the second load, so nothing from the first file's
            // .csc is carried over.
            Assert.All(csv.CSCDescription, d => Assert.Equal("", d));
        }

        // Saving keeps the previous file as <file>.old.
        [Fact]
        public void SaveKeepsBackupOfPreviousFile()
        {
            string path = WriteCsv("EDDX;T;N52:30;E013:15;0;0;0;;;EDWW");
            var csv = new CSVFile();
            csv.loadCSV(path);
            Assert.True(csv.ContainsColumn("Name"));
            csv.CSVDataset.Tables[0].Rows[0][2] = "Renamed";
            csv.saveCSV();

            // The .old copy still holds the original name.
            Assert.Contains("EDDX;T;N52:30", File.ReadAllText(path + ".old"));
            Assert.Contains("EDDX;Renamed;N52:30", File.ReadAllText(path));
        }
    }
}
