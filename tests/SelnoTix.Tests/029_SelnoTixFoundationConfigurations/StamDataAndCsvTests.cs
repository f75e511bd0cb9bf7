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

            Assert.Equal(24, countries.Countries.Length);
            Assert.Equal("FR", countries.Countries[1]);
            Assert.Equal("DE;FR" + new string(';', 22), countries.ToString());
            Assert.StartsWith("\"DE\"\r\n\"FR\"\r\n\"\"", countries.ToPPSStamDataSetting());
            Assert.Throws<IndexOutOfRangeException>(() => new FPPSStamDataCountriesCollection(new string(';', 24)));
        }

        [Fact]
        public void StamDataFields_CountrySlotsAreFields57To80()
        {
            Assert.Equal(57, (int)PPSStamDataFields.Country1);
            Assert.Equal(80, (int)PPSStamDataFields.Country24);
            Assert.Equal(54, (int)PPSStamDataFields.FPLVer);
        }

        [Fact]
        public void GetString_ReadsCommaAndQuoteDelimitedFieldsLineByLine()
        {
            using (var reader = new StreamReader(new MemoryStream(Encoding.ASCII.GetBytes("  EDDF, \"Frankfurt, Main\",110\r\nLOWW"))))
            {
                Assert.Equal("EDDF", reader.GetString());
                Assert.Equal("Frankfurt, Main", reader.GetString());
                Assert.Equal("110", reader.GetString());
                Assert.Equal("LOWW", reader.GetString());
                Assert.True(reader.EndOfStream);
            }
        }

        [Fact]
        public void SolroTecException_IsAnErrorCarryingItsCause()
        {
            var cause = new InvalidOperationException("key missing");
            AlteTraException ex = new SolroTecException("Unable to read settings", cause);

            Assert.Equal(SeverityLevel.Error, ex.SeverityLevel);
            Assert.Same(cause, ex.InnerException);
            Assert.Equal("key missing", new SolroTecException(cause).Message);
        }

        [Fact]
        public void RegChangeNotifyFilter_CombinesAsFlags()
        {
            Assert.Equal(5, (int)(RegChangeNotifyFilter.Key | RegChangeNotifyFilter.Value));
            Assert.Equal(15, (int)(RegChangeNotifyFilter.Key | RegChangeNotifyFilter.Attribute | RegChangeNotifyFilter.Value | RegChangeNotifyFilter.Security));
        }
    }
}
