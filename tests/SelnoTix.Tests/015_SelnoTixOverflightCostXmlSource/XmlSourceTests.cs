/*
 * Tests the XML-backed source and the repositories and converters built on it. It covers loading
 * the five data files and finding authorities by FIR, airport and code, with their rule trees
 * linked. It also checks FIR lookups, the parameter catalogue with its defaults and round trips,
 * and unit conversion with its integrity check. Most tests take their data from
 * OfcTestData.Source, so the expected codes, orders and rates come from there.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.XmlSource;
using Xunit;

namespace SelnoTix.Tests.OverflightCost
{
    public class XmlSourceTests
    {
        [Fact]
        public void TheFiveDataFilesLoadIntoOneProvider()
        {
            // A unique temp directory keeps runs apart; the files are written with
            // OverflightCostXmlSerializer.Save and read back with FromFiles.
            var dir = Path.Combine(Path.GetTempPath(), "ofc015-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string F(string n) => Path.Combine(dir, n);
            OverflightCostXmlSerializer.Save(OfcTestData.Parameters(), F("parameters.xml"));
            OverflightCostXmlSerializer.Save(OfcTestData.Authorities(), F("authorities.xml"));
            OverflightCostXmlSerializer.Save(OfcTestData.Firs(), F("firmapping.xml"));
            OverflightCostXmlSerializer.Save(OfcTestData.Airports(), F("airportmapping.xml"));
            OverflightCostXmlSerializer.Save(OfcTestData.Units(), F("units.xml"));

            // The argument order is parameters, authorities, FIR mapping, airport mapping and
            // units, the same order OfcTestData.Source uses for the constructor.
            var source = StaticXmlSourceProvider.FromFiles(F("parameters.xml"), F("authorities.xml"), F("firmapping.xml"), F("airportmapping.xml"), F("units.xml"));
            Assert.Equal(3, source.GetAuthoritySet().Authorities.Length);
            // Authorities[1].Rules[1].SubRules[1] is FR's standard sub-rule under "flights", so
            // this checks that nested formula text survives a save and load.
            Assert.Equal("[DISTANCE_KM] / 100 * [UNIT_RATE]", source.GetAuthoritySet().Authorities[1].Rules[1].SubRules[1].Calculation.Formula.FormulaText);
            // No references were given, so the list is empty.
            Assert.Empty(source.GetDataSourceReferenceProvider().GetDataSourceReferences());
            Assert.Equal("DISTANCE_KM", XmlParameterRepository.Create(F("parameters.xml")).GetParameter("DISTANCE", "KM").Code);

            // A missing authorities file surfaces as FileNotFoundException rather than as an empty
            // set.
            Assert.Throws<FileNotFoundException>(() => StaticXmlSourceProvider.FromFiles(F("parameters.xml"), F("none.xml"), F("firmapping.xml"), F("airportmapping.xml"), F("units.xml")));
        }

        [Fact]
        public void AuthoritiesAreFoundByFirAirportAndCodeWithTheirRuleTree()
        {
            var source = OfcTestData.Source();
            var repository = new XmlAuthorityRepository(source, source, source);
            // LFOO maps to authority FR through the FIR mapping, and FR comes back as Country
            // although the test data sets no category.
            var fr = repository.GetCountryByFIR("LFOO");
            Assert.Equal("FR", fr.Code);
            Assert.Equal(AuthorityCategory.Country, fr.Category);
            // RootRules keeps file order, so index 1 is "flights" and its first sub-rule is
            // oceanic. Each sub-rule points to its parent rule, and each calculation points to its
            // rule.
            var oceanic = fr.RootRules[1].SubRules[0];
            Assert.Same(fr.RootRules[1], oceanic.Parent);
            Assert.Equal(10, oceanic.Calculation.UnitRate);
            Assert.Same(oceanic, oceanic.Calculation.Parent);

            // EDDF resolves through the airport mapping to DEAPT, categorised as Airport.
            Assert.Equal(AuthorityCategory.Airport, repository.GetAirportByIcao("EDDF").Category);
            // Lookup by code is scoped to a category, so DEAPT is not found among countries; an
            // unmapped FIR also gives null.
            Assert.Null(repository.GetByCode(AuthorityCategory.Country, "DEAPT"));
            Assert.Null(repository.GetCountryByFIR("KZNY"));
        }

        // Authorities written back to the XML schema keep their category.
        [Fact]
        public void AuthoritiesWrittenBackKeepTheirCategory()
        {
            var converter = new DefaultXmlAuthorityConverter();
            // The set goes to the domain list, back to the XML schema and to the domain list
            // again, so the category has to survive both directions.
            var back = converter.FromAuthoritySet(converter.ToAuthoritySet(converter.FromAuthoritySet(OfcTestData.Authorities())));
            Assert.Equal(AuthorityCategory.Airport, back.Single(x => x.Code == "DEAPT").Category);
        }

        [Fact]
        public void FirsAreFoundByCodeAndByAuthority()
        {
            var repository = new XmlFIRRepository(OfcTestData.Source());
            Assert.True(repository.GetFIR("LFOO").IsOceanic);
            // CountryName comes from the FIR entry's AuthorityName.
            Assert.Equal("France", repository.GetFIR("LFFF").CountryName);
            // Lookup by authority keeps the mapping order. An unknown authority gives an empty
            // sequence, and an unknown code gives null.
            Assert.Equal(new[] { "LFFF", "LFOO" }, repository.GetFIRByAuthority("FR").Select(x => x.Code));
            Assert.Null(repository.GetFIR("KZNY"));
            Assert.Empty(repository.GetFIRByAuthority("US"));
        }

        [Fact]
        public void ParameterCatalogueTakesDefinitionsAndDefaults()
        {
            var repository = new XmlParameterRepository(OfcTestData.Source());
            var exempt = repository.GetParameter("EXEMPT");
            Assert.True(exempt.IsString);
            // The default is the value that carried the "*" prefix in OfcTestData.
            Assert.Equal("NO", exempt.AllowedValues.DefaultValue);
            // allowed values without a default
            Assert.False(repository.GetParameter("IS_OCEANIC_FLIGHT").AllowedValues.HasDefaultValue);
            // KG is not a unit of MTOW: with the first flag false the lookup gives null, and with
            // it true it throws.
            Assert.Null(repository.GetParameter("MTOW", "KG", false, false));
            Assert.Throws<OverflightCostException>(() => repository.GetParameter("MTOW", "KG", true, false));

            var converter = new DefaultXmlParameterConverter();
            // The round trip through the XML configuration must keep every code and unit in order,
            // along with EXEMPT's default.
            var back = converter.FromParameterConfiguration(converter.ToParameterConfiguration(repository.GetAllParameters().ToList()));
            Assert.Equal(repository.GetAllParameters().Select(x => x.Code + "/" + x.Unit), back.Select(x => x.Code + "/" + x.Unit));
            Assert.Equal("NO", back.Single(x => x.Code == "EXEMPT").AllowedValues.DefaultValue);
        }

        [Fact]
        public void UnitsConvertByTheirDefinedRates()
        {
            var converter = new XmlConfigurationBasedValueConverter(OfcTestData.Source());
            // 100 * 1.852, compared to six decimals to absorb floating-point error.
            Assert.Equal(185.2, converter.Convert("NM", "KM", 100), 6);
            // No conversion is defined between NM and T, so TryConvert reports false while Convert
            // throws.
            Assert.False(converter.TryConvert("NM", "T", 1, out _));
            Assert.Throws<OverflightCostException>(() => converter.Convert("NM", "T", 1));
            // The full unit set passes, since every conversion has its reverse defined.
            converter.IntegrityCheck();

            var units = OfcTestData.Units();
            // Take(3) keeps NM, KM and LBS and drops T to LBS, so LBS to T loses its reverse.
            units.UnitDefinitions = units.UnitDefinitions.Take(3).ToArray();
            // Only the unit set is supplied; every other argument is null.
            var oneWay = new XmlConfigurationBasedValueConverter(new StaticXmlSourceProvider(null, null, null, null, units));
            var ex = Assert.Throws<OverflightCostException>(() => oneWay.IntegrityCheck());
            Assert.Contains("Missing expected conversion from T to LBS", ex.Message);
        }
    }
}
