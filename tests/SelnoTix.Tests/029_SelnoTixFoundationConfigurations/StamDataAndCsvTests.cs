/*
 * Checks a country list that always has 24 slots and is filled from semicolon-separated text, and
 * the GetString reader extension that returns one comma- or quote-delimited field per call.
 */
using System;
using System.IO;
using System.Text;
using RegistryUtils;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.ConfigurationsFoundation
{
    public class StamDataAndCsvTests
    {
        [Fact]
        public void CountriesCollection_FillsTheSlotsAndWritesBothForms()
        {
            var countries = new FPPSStamDataCountriesCollection("DE;FR");

            // Two countries are given and 22 slots stay empty, which is why ToString ends with 22
            // semicolons.
            Assert.Equal(24, countries.Countries.Length);
            Assert.Equal("FR", countries.Countries[1]);
            Assert.Equal("DE;FR" + new string(';', 22), countries.ToString());
            // The setting form puts each slot in double quotes on its own CRLF line. An empty slot
            // becomes "".
            Assert.StartsWith("\"DE\"\r\n\"FR\"\r\n\"\"", countries.ToPPSStamDataSetting());
            // 24 semicolons make 25 fields, one more than there are slots.
            Assert.Throws<IndexOutOfRangeException>(() => new FPPSStamDataCountriesCollection(new string(';', 24)));
            // A leading empty field keeps FR in slot 1.
            Assert.Equal(";FR" + new string(';', 22), new FPPSStamDataCountriesCollection(";FR").ToString());
        }

        [Fact]
        public void GetString_ReadsCommaAndQuoteDelimitedFieldsLineByLine()
        {
            // Leading blanks are skipped, the quoted field keeps its comma, and CRLF ends the
            // field before LOWW.
            using (var reader = new StreamReader(new MemoryStream(Encoding.ASCII.GetBytes("  EDDF, \"Frankfurt, Main\",110\r\nLOWW"))))
            {
                Assert.Equal("EDDF", reader.GetString());
                Assert.Equal("Frankfurt, Main", reader.GetString());
                Assert.Equal("110", reader.GetString());
                Assert.Equal("LOWW", reader.GetString());
                Assert.True(reader.EndOfStream);
            }
            using (var reader = new StreamReader(new MemoryStream(Encoding.ASCII.GetBytes("EDDF,,110"))))
                Assert.Equal(new[] { "EDDF", "", "110" }, new[] { reader.GetString(), reader.GetString(), reader.GetString() });
        }
    }
}
