/*
 * Reads hand-written XML into the schema classes with XmlSerializer. The tests pin element and
 * attribute names, the nesting of rules and sub-rules, when HasCalculation holds, and how the
 * header is parsed. Head supplies the timestamp and key attributes that every root element here
 * carries.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;
using Xunit;

namespace SelnoTix.Tests.OverflightCostXmlSchema
{
    public class OverflightCostXmlSchemaTests
    {
        const string Head = " timestamp=\"2024-03-15T07:30:00\" key=\"3f2504e0-4f89-11d3-9a0c-0305e82c3301\"";

        /// <summary>
        /// XmlSerializer reports unreadable input as InvalidOperationException, which the
        /// failing-file tests expect.
        /// </summary>
        static T Read<T>(string xml) => (T)new XmlSerializer(typeof(T)).Deserialize(new StringReader(xml));

        [Fact]
        public void AuthorityFileReadsNestedRulesAndCalculation()
        {
            // The parent rule has only a condition formula and sub-rules. The sub-rule has a
            // calculation with currency, unitRate and a formula that lists its parameter names.
            var set = Read<AuthoritySet>("<authoritySet name=\"EU\"" + Head + "><authorities><authority code=\"ED\" name=\"DFS\"><countries><country>DE</country></countries><rules>" +
                "<rule name=\"base\"><formula><formulaText>F</formulaText></formula><subRules><rule name=\"sub\"><calculation currency=\"EUR\" unitRate=\"72.5\">" +
                "<formula><formulaText>d*w*r</formulaText><parameters><name>d</name><name>w</name></parameters></formula></calculation></rule></subRules></rule>" +
                "</rules></authority></authorities></authoritySet>");
            var rule = set.Authorities[0].Rules[0];
            Assert.Equal("DE", set.Authorities[0].Countries[0]);
            Assert.False(rule.HasCalculation);
            var sub = rule.SubRules[0];
            Assert.True(sub.HasCalculation);
            Assert.Equal(72.5, sub.Calculation.UnitRate);
            Assert.Equal(new[] { "d", "w" }, sub.Calculation.Formula.Parameters);
            // An absent unknownParameters element leaves the property null, not an empty array.
            Assert.Null(sub.Calculation.Formula.UnknownParameters);
        }

        [Fact]
        public void HasCalculationNeedsNonEmptyFormulaText()
        {
            // A calculation without a formula, or with empty formula text, does not count as a
            // calculation.
            Assert.False(new AuthorityRule { Calculation = new AuthorityCalculation() }.HasCalculation);
            Assert.False(new AuthorityRule { Calculation = new AuthorityCalculation { Formula = new RuleFormula { FormulaText = "" } } }.HasCalculation);
        }

        [Fact]
        public void UnknownDataTypeNameFailsTheFile()
        {
            // The lowercase datatype "double" is not an accepted name, so the whole file fails to
            // read.
            Assert.Throws<InvalidOperationException>(() => Read<ParameterConfiguration>(
                "<parameterConfiguration" + Head + "><parameterDefinitions><parameter datatype=\"double\" /></parameterDefinitions></parameterConfiguration>"));
        }

        [Fact]
        public void HeaderCarriesTimestampAndKeyAndRejectsBadTimestamp()
        {
            var set = Read<AirportMappingSet>("<airportMapping" + Head + " />");
            // A timestamp without a zone is read as written, keeping its clock time.
            Assert.Equal(new DateTime(2024, 3, 15, 7, 30, 0), set.Timestamp);
            Assert.Equal(new Guid("3f2504e0-4f89-11d3-9a0c-0305e82c3301"), set.Key);
            // A day.month.year timestamp is rejected rather than parsed.
            Assert.Throws<InvalidOperationException>(() => Read<AirportMappingSet>("<airportMapping timestamp=\"15.03.2024\" />"));
        }
    }
}
