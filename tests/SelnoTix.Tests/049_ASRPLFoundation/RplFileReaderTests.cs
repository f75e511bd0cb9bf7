/*
 * Tests of RplFileReader.Read on files written for each case. ReaderOf writes the lines to a
 * temporary file and hands back a deferred read that deletes the file afterwards. Because the read
 * is deferred, the same delegate can be invoked directly or given to Assert.Throws.
 */
using System;
using System.IO;
using ASRPLFoundation;
using Xunit;

namespace SelnoTix.Tests.RplFoundation
{
    public class RplFileReaderTests
    {
        /// <summary>
        /// A full flight line. Its dates 240315 and 241026 read as 15 March and 26 October 2024,
        /// and its times 0730 and 0130 read as a 07:30 departure and a 1:30 elapsed time.
        /// </summary>
        const string Flight = "2 240315 241026 1234567 DLH123     A320 M EDDF 0730 EGLL 0130 +";

        static Func<RplEntry[]> ReaderOf(params string[] lines)
        {
            var path = Path.GetTempFileName();
            File.WriteAllLines(path, lines);
            // The delete sits in finally, so the file goes even when Read throws.
            return () => { try { return RplFileReader.Read(path).ToArray(); } finally { File.Delete(path); } };
        }

        [Fact]
        public void ReadsFlightRouteAndRemarksLines()
        {
            // The "3" line before any flight is dropped and the blank line is skipped. The remarks
            // line attaches to the first flight. The second flight has no route line, so its Route
            // stays null.
            var entries = ReaderOf("3 ignored before any flight", Flight, "3 N0450F350 DCT TOBAK UL607 SPI", "", "4 EET/EGTT0045",
                Flight.Replace("DLH123 ", "DLH124X"))();
            Assert.Equal(2, entries.Length);
            var e = entries[0];
            Assert.Equal(new DateTime(2024, 3, 15), e.ValidFrom);
            Assert.Equal(new DateTime(2024, 10, 26), e.ValidUntil);
            Assert.Equal("1234567", e.DaysOfOperation);
            Assert.Equal("DLH123", e.AircraftIdentification);
            Assert.Equal("A320", e.AircraftType);
            Assert.Equal("M", e.WakeTurbulenceCategory);
            Assert.Equal("EDDF", e.DepartureAerodrome);
            Assert.Equal(new TimeSpan(7, 30, 0), e.DepartureTime);
            Assert.Equal("EGLL", e.DestinationAerodrome);
            Assert.Equal(new TimeSpan(1, 30, 0), e.TotalEstimatedElapsedTime);
            Assert.Equal("+", e.EntryType);
            Assert.Equal("N0450F350 DCT TOBAK UL607 SPI", e.Route);
            Assert.Equal("EET/EGTT0045", e.Remarks);
            Assert.Equal("DLH124X", entries[1].AircraftIdentification);
            Assert.Null(entries[1].Route);
            // Consecutive route lines are joined with one space.
            Assert.Equal("DCT TOBAK UL607 SPI", ReaderOf(Flight, "3 DCT TOBAK", "3 UL607 SPI")()[0].Route);
        }

        [Fact]
        public void ShortOrMalformedFlightLinesFailTheRead()
        {
            // A line cut to 60 characters is expected to throw ArgumentOutOfRangeException, and
            // "07h0" a FormatException. "241315" puts month 13 in the date.
            Assert.Throws<ArgumentOutOfRangeException>(ReaderOf(Flight.Substring(0, 60)));
            Assert.Throws<FormatException>(ReaderOf(Flight.Replace("0730", "07h0")));
            Assert.Throws<ArgumentOutOfRangeException>(ReaderOf(Flight.Replace("240315", "241315")));
        }
    }
}
