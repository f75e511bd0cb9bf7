/*
 * Builds MainLogReader objects from Base64 or from plain text and checks how they look up single
 * @@ values and @@START…@@END sections, and what they return or throw for bad or missing input.
 * FromText joins the lines with CRLF, the line end the readers expect from Windows-written logs.
 */
using System;
using System.Text;
using Microsoft.Extensions.Logging.Abstractions;
using SelnoTix.Utility.MainLog.Reader;
using Xunit;

namespace SelnoTix.Tests.MainLogReader
{
    public class MainLogReaderTests
    {
        // Main logs written on Windows end their lines with CRLF, whatever the platform reading them.
        static readonly string NL = "\r\n";

        /// <summary>
        /// Joins the lines with CRLF and adds one after the last line, so each line ends the same
        /// way.
        /// </summary>
        static SelnoTix.Utility.MainLog.Reader.MainLogReader FromText(params string[] lines)
            => SelnoTix.Utility.MainLog.Reader.MainLogReader.CreateFromText(string.Join(NL, lines) + NL, NullLogger.Instance);

        [Fact]
        public void ReadsBase64MainLogWithUnixLineEnds()
        {
            // The decoded text uses LF only, and the reader still finds the value and the section.
            var base64 = Convert.ToBase64String(Encoding.UTF8.GetBytes("@@ALT 350\n@@STARTROUTE\nABC DCT XYZ\n@@ENDROUTE"));
            var reader = SelnoTix.Utility.MainLog.Reader.MainLogReader.CreateMainLogReader(base64, NullLogger.Instance);

            Assert.Equal("350", Assert.IsType<MainLogValue>(reader.GetValue("ALT")).Content);
            Assert.Equal("ABC DCT XYZ", Assert.IsType<MainLogSection>(reader.GetSection("ROUTE")).Content);
        }

        [Fact]
        public void RejectsInputThatIsNotBase64OrNotAMainLog()
        {
            // Three failures: text that is not Base64, text with no @@ code, and a lone "@@ALT"
            // with no content and no line end, which throws IndexOutOfRangeException.
            Assert.Throws<ArgumentException>(() => SelnoTix.Utility.MainLog.Reader.MainLogReader.CreateMainLogReader("not base64!", NullLogger.Instance));
            Assert.Throws<ArgumentException>(() => FromText("no codes here"));
            Assert.Throws<IndexOutOfRangeException>(() => SelnoTix.Utility.MainLog.Reader.MainLogReader.CreateFromText("@@ALT", NullLogger.Instance));
        }

        [Fact]
        public void ValueLookupTakesFirstOccurrenceAndStopsAtNextCode()
        {
            // "@@A 1 @@B 2" gives A the value "1" because a value stops at the next code; the
            // later "@@A 3" is not used.
            var reader = FromText("@@A 1 @@B 2", "@@A 3", "@@LAST tail");

            // The lookup ignores case and takes the code with or without its @@ prefix.
            var a = Assert.IsType<MainLogValue>(reader.GetValue("@@a"));
            Assert.Equal(("@@A", "1"), (a.Code, a.Content));
            Assert.Equal("2", ((MainLogValue)reader.GetValue("B")).Content);
            Assert.Equal("tail", ((MainLogValue)reader.GetValue("LAST")).Content);
            // ValueNotFound carries the code that was looked up as its message.
            Assert.Equal("C", Assert.IsType<ValueNotFound>(reader.GetValue("C")).Message);
        }

        [Fact]
        public void SectionLookupHidesInnerCodesAndKnowsAltWaypointsEnd()
        {
            // ALT1WAYPOINTS closes with ENDALTWAYPOINTS, not with ENDALT1WAYPOINTS.
            var reader = FromText("@@STARTFUEL", "@@TRIP 5000", "@@ENDFUEL", "@@STARTALT1WAYPOINTS", "WPT1", "@@ENDALTWAYPOINTS");

            Assert.Equal("@@TRIP 5000", ((MainLogSection)reader.GetSection("@@startfuel")).Content);
            // A code inside a section is not found as a value.
            Assert.IsType<ValueNotFound>(reader.GetValue("TRIP"));
            Assert.Equal("WPT1", ((MainLogSection)reader.GetSection("ALT1WAYPOINTS")).Content);
            Assert.Equal("Section not found: X", Assert.IsType<SectionNotFound>(reader.GetSection("X")).Message);
        }

        [Fact]
        public void TruncatedLogSkipsTheSectionWithoutEndCode()
        {
            // ROUTE has no end code, so that section is not found, while ALT before it is still
            // read.
            var reader = FromText("@@ALT 350", "@@STARTROUTE", "ABC DCT XYZ");

            Assert.IsType<SectionNotFound>(reader.GetSection("ROUTE"));
            Assert.Equal("350", ((MainLogValue)reader.GetValue("ALT")).Content);
        }
    }
}
