/*
 * Builds one small tariff in memory and hands its pieces to the tests: the parameter catalogue,
 * authorities with their rule trees, FIR and airport mappings, unit conversions and exchange
 * rates. Each factory returns a fresh object with a new Guid key, so two calls never share an
 * instance or a key. Source bundles the sets the calculator reads, and Calculator wires the XML
 * repositories, speculators and NCalc engine on top of it. Segment fills a segment through the
 * calculator's own parameter lookup. WritePackage serializes the same sets into an encrypted zip
 * that the package loader tests read back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Xml.Serialization;
using SelnoTix.OverflightCost.Core;
using SelnoTix.OverflightCost.Core.Speculation;
using SelnoTix.OverflightCost.NCalc;
using SelnoTix.OverflightCost.Packaging.Core;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;
using SelnoTix.OverflightCost.XmlSource;
using X = SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using DataType = SelnoTix.OverflightCost.XmlSchema.ParameterSchema.DataType;

namespace SelnoTix.Tests.OverflightCost
{
    /// <summary>
    /// Test data: a small tariff with FIRs EDGG (authority DE), LFFF and oceanic LFOO (FR) and
    /// airport EDDF (DEAPT). DE: 2.5 EUR per NM + 10; FR: 50 EUR per 100 km, oceanic 10 EUR per
    /// great-circle NM; EDDF: 4 EUR per tonne MTOW. 1 EUR = 1.1 USD.
    /// </summary>
    static class OfcTestData
    {
        public static ParameterConfiguration Parameters()
        {
            // Both lists are filled by the local Add below, and each definition yields one formula
            // parameter per unit, so DISTANCE with NM and KM gives two entries.
            var defs = new List<ParameterDefinition>();
            var formula = new List<FormulaParameter>();
            // A leading "*" on an allowed value marks it as the default and is stripped, so
            // EXEMPT's "YES", "*NO" becomes YES (not default) and NO (default). The unit "NONE"
            // keeps the bare code, and any other unit is appended, so DISTANCE with NM gives
            // DISTANCE_NM, the name formulas use in brackets.
            void Add(string code, DataType type, string[] units, params string[] allowed)
            {
                var values = Array.ConvertAll(allowed, v => new AllowedValue { Value = v.TrimStart('*'), IsDefault = v.StartsWith("*") });
                defs.Add(new ParameterDefinition { Code = code, Name = code, DataType = type, AllowedValues = values });
                foreach (var u in units)
                    formula.Add(new FormulaParameter { Code = u == "NONE" ? code : code + "_" + u, DefinitionCode = code, UnitCode = u });
            }
            var none = new[] { "NONE" };
            Add("DISTANCE", DataType.Double, new[] { "NM", "KM" });
            Add("GCD_DISTANCE", DataType.Double, new[] { "NM", "KM" });
            // The terminal test supplies MTOW_LBS while DEAPT's formula reads MTOW_T, so this pair
            // depends on the LBS and T conversions in Units.
            Add("MTOW", DataType.Double, new[] { "LBS", "T" });
            Add("UNIT_RATE", DataType.Double, none);
            Add("FIXED_CHARGES", DataType.Double, none);
            Add("UNKNOWN", DataType.String, none);
            Add("DEP", DataType.String, none);
            Add("DEST", DataType.String, none);
            Add("AIRCRAFT_TYPE", DataType.String, none);
            Add("IS_OCEANIC_FLIGHT", DataType.String, none, "YES", "NO");
            Add("IS_USA_FLIGHT", DataType.String, none, "YES", "NO");
            // EXEMPT is the only definition here with a default, NO, which keeps FR's exempt rule
            // from applying when a segment sets nothing; IS_OCEANIC_FLIGHT and IS_USA_FLIGHT list
            // values without one.
            Add("EXEMPT", DataType.String, none, "YES", "*NO");
            return new ParameterConfiguration { Key = Guid.NewGuid(), ParameterDefinitions = defs.ToArray(), FormulaParameters = formula.ToArray() };
        }

        /// <summary>
        /// A null text yields a null formula rather than one with empty text, so Rule can pass null
        /// for a rule without a condition, as the "standard" rules do.
        /// </summary>
        static X.RuleFormula F(string text) => text == null ? null : new X.RuleFormula { FormulaText = text };

        /// <summary>
        /// The rule's own Formula holds the condition that selects it, while Calculation.Formula
        /// holds the cost expression, in which UnitRate and FixedCharges appear as [UNIT_RATE] and
        /// [FIXED_CHARGES]: DE's standard rule on 300 NM gives 300 * 2.5 + 10 = 760.
        /// </summary>
        static X.AuthorityRule Rule(string name, string condition, string currency, double rate, double fixedCharges, string formula) =>
            new X.AuthorityRule { Name = name, Formula = F(condition), Calculation = new X.AuthorityCalculation { Currency = currency, UnitRate = rate, FixedCharges = fixedCharges, Formula = F(formula) } };

        /// <summary>
        /// deFormula replaces only DE's standard cost expression, and the NCalc tests pass their
        /// own text here. The order of authorities and rules matters, because tests index
        /// Authorities[1].Rules[1].SubRules[1] and RootRules[1].SubRules[0]. FR sets no Category,
        /// yet the XmlSource tests expect it back as Country. FR's "flights" rule has no
        /// calculation of its own, only sub-rules, and its standard sub-rule prices in blocks of
        /// 100 km: 200 NM = 370.4 km, / 100 * 50 = 185.2.
        /// </summary>
        public static AuthoritySet Authorities(string deFormula = "[DISTANCE_NM] * [UNIT_RATE] + [FIXED_CHARGES]") => new AuthoritySet
        {
            Key = Guid.NewGuid(),
            Authorities = new[]
            {
                new X.Authority { Code = "DE", Name = "Germany", Category = "Country", Countries = new[] { "DE" }, Rules = new[]
                {
                    Rule("usa", "[IS_USA_FLIGHT] = 'YES'", "EUR", 0, 5, "[FIXED_CHARGES]"),
                    Rule("standard", null, "EUR", 2.5, 10, deFormula)
                } },
                new X.Authority { Code = "FR", Name = "France", Countries = new[] { "FR" }, Rules = new[]
                {
                    Rule("exempt", "[EXEMPT] = 'YES'", "EUR", 0, 0, "0"),
                    new X.AuthorityRule { Name = "flights", SubRules = new[]
                    {
                        Rule("oceanic", "[IS_OCEANIC_FLIGHT] = 'YES'", "EUR", 10, 0, "[GCD_DISTANCE_NM] * [UNIT_RATE]"),
                        Rule("standard", null, "EUR", 50, 0, "[DISTANCE_KM] / 100 * [UNIT_RATE]")
                    } }
                } },
                new X.Authority { Code = "DEAPT", Name = "Frankfurt", Category = "Airport", Rules = new[]
                {
                    Rule("terminal", null, "EUR", 4, 0, "[MTOW_T] * [UNIT_RATE]")
                } }
            }
        };

        /// <summary>
        /// The entry order, LFFF before LFOO, is what the GetFIRByAuthority("FR") and Entries[2]
        /// assertions expect. LFOO alone is oceanic, and the tests expect IS_OCEANIC_FLIGHT to be
        /// derived from that for segments there.
        /// </summary>
        public static FIRMappingSet Firs() => new FIRMappingSet
        {
            Key = Guid.NewGuid(),
            Entries = new[]
            {
                new FIREntry { Code = "EDGG", Authority = "DE", AuthorityName = "Germany" },
                new FIREntry { Code = "LFFF", Authority = "FR", AuthorityName = "France" },
                new FIREntry { Code = "LFOO", Authority = "FR", AuthorityName = "France", IsOceanic = true }
            }
        };

        /// <summary>
        /// IataCode holds "DEAPT", the same string as the airport authority's Code, and the airport
        /// lies in EDGG; the tests look it up by the ICAO code EDDF.
        /// </summary>
        public static AirportMappingSet Airports() => new AirportMappingSet
        {
            Key = Guid.NewGuid(),
            Entries = new[] { new AirportEntry { IcaoCode = "EDDF", IataCode = "DEAPT", Fir = "EDGG" } }
        };

        /// <summary>
        /// Each unit carries a single conversion to one target, applied as a multiplication: 100 NM
        /// * 1.852 = 185.2 KM.
        /// </summary>
        static UnitDefinition Unit(string code, string target, double rate) => new UnitDefinition
        {
            Code = code, Name = code, Conversions = new[] { new UnitConversionValue { TargetCode = target, ConversionRate = rate } }
        };

        /// <summary>
        /// The four definitions form two mutually inverse pairs, and the integrity check test drops
        /// the fourth (T to LBS) and expects an error naming it. With these rates, 110000 LBS *
        /// 0.00045359237 ≈ 49.9 T.
        /// </summary>
        public static UnitDefinitionSet Units() => new UnitDefinitionSet
        {
            Key = Guid.NewGuid(),
            UnitDefinitions = new[] { Unit("NM", "KM", 1.852), Unit("KM", "NM", 1 / 1.852), Unit("LBS", "T", 0.00045359237), Unit("T", "LBS", 1 / 0.00045359237) }
        };

        /// <summary>
        /// These rates go into the package only; Source takes no exchange rate set.
        /// </summary>
        public static ExchangeRateSet Rates() => new ExchangeRateSet
        {
            Key = Guid.NewGuid(), BaseSymbol = "EUR", ExchangeRates = new[] { new ExchangeRate { Symbol = "USD", Rate = 1.1 } }
        };

        /// <summary>
        /// A null argument falls back to Authorities() with its default DE formula, and every call
        /// builds fresh parameter, FIR, airport and unit sets.
        /// </summary>
        public static StaticXmlSourceProvider Source(AuthoritySet authorities = null) =>
            new StaticXmlSourceProvider(Parameters(), authorities ?? Authorities(), Firs(), Airports(), Units());

        /// <summary>The calculator joined from the XML repositories and the NCalc engine.</summary>
        public static OverflightCostCalculator Calculator(StaticXmlSourceProvider source = null, IEnumerable<IFunctionEvaluator> functions = null, IReadOnlyDictionary<string, Guid> references = null)
        {
            // The repositories and the unit converter all read this one source, so a custom
            // authority set passed in changes only the rules, not the catalogue or mappings.
            source = source ?? Source();
            var parameters = new XmlParameterRepository(source);
            var firs = new XmlFIRRepository(source);
            // GCD speculation gets the parameter repository and oceanic speculation the FIR
            // repository. The tests expect a missing GCD_DISTANCE to be filled from DISTANCE,
            // IS_OCEANIC_FLIGHT from the FIR, the USA flag from DEP, and EXEMPT from its default.
            var speculators = new DefaultParameterSpeculatorService(new IParameterSpeculator[]
            {
                new GCDParameterSpeculator(parameters), new OceanicParameterSpeculator(firs), new UsaFlightParameterSpeculator(), new DefaultValueParameterSpeculator()
            });
            // The same source object fills all three arguments of XmlAuthorityRepository.
            var factory = new DefaultCalculationContextFactory(new XmlConfigurationBasedValueConverter(source), speculators, parameters, new XmlAuthorityRepository(source, source, source));
            // A null function list goes straight to the engine. References default to an empty
            // dictionary, and a supplied one reappears as the same instance in the result's
            // DataSourceReferences.
            return new OverflightCostCalculator(factory, parameters, new NCalcCalculationEngine(functions),
                new StaticDataSourceReferenceProvider(references ?? new Dictionary<string, Guid>()));
        }

        public static OverflightCostSegmentParameters Segment(OverflightCostCalculator calculator, string fir, params (string code, object value)[] values)
        {
            var segment = new OverflightCostSegmentParameters(fir);
            foreach (var (code, value) in values)
            {
                if (value is string s) segment.WithParameter(calculator.FindParameter(code), s);
                else segment.WithParameter(calculator.FindParameter(code), Convert.ToDouble(value));
            }
            return segment;
        }

        /// <summary>
        /// Writes an OFC package the way the loader reads it: manifest.xml, and each asset gzipped
        /// and encrypted with the package format's own key derivation. Assets named in skip are
        /// listed in the manifest but not written.
        /// </summary>
        public static string WritePackage(string path, DateTime timestamp, params string[] skip)
        {
            // Each key names the asset in the manifest and is also passed to Encryptor, so every
            // asset is encrypted under its own key string.
            var assets = new (string key, string path, string type, object data)[]
            {
                ("PARAMETERS", @"assets\parameters.xml", "parameters", Parameters()),
                ("AUTHORITIES", @"assets\authorities.xml", "authorities", Authorities()),
                ("FIR_MAPPING", @"assets\firmapping.xml", "firmapping", Firs()),
                ("EXCHANGE_RATES", @"assets\exchangerates.xml", "exchangerates", Rates()),
                ("UNIT_DEFINITIONS", @"assets\unitdefinitions.xml", "units", Units()),
                ("AIRPORT_MAPPING", @"assets\airportmapping.xml", "airportmapping", Airports())
            };
            // The manifest lists all six assets as encrypted, skipped ones included, which is how
            // the missing-asset test gets a manifest entry with no file behind it.
            var manifest = new Manifest
            {
                Id = Guid.NewGuid(), Timestamp = timestamp,
                Assets = Array.ConvertAll(assets, a => new ManifestAsset { Key = a.key, Path = a.path, Type = a.type, Encrypted = true })
            };
            // The per-test temp directory has to exist before File.Create can make the zip in it.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            using (var zip = new ZipArchive(File.Create(path), ZipArchiveMode.Create))
            {
                // The manifest is written as plain XML, neither compressed nor encrypted.
                using (var s = zip.CreateEntry("manifest.xml").Open())
                    new XmlSerializer(typeof(Manifest)).Serialize(s, manifest);
                foreach (var a in assets)
                {
                    if (Array.IndexOf(skip, a.key) >= 0) continue;
                    // The streams stack as serializer → gzip → crypto → zip entry, so the data is
                    // compressed before it is encrypted. Disposing in reverse order lets gzip
                    // flush its tail and the crypto stream write its final block before the entry
                    // closes.
                    using (var s = zip.CreateEntry(a.path).Open())
                    using (var crypto = new CryptoStream(s, PackageEncryption.Encryptor(a.key), CryptoStreamMode.Write))
                    using (var gzip = new GZipStream(crypto, CompressionMode.Compress))
                        new XmlSerializer(a.data.GetType()).Serialize(gzip, a.data);
                }
            }
            return path;
        }

        /// <summary>
        /// The class derives from the loader's decryption class to reuse its protected key
        /// derivation and crypto provider. It swaps in CreateEncryptor, so the bytes written here
        /// match the transform the loader builds for reading.
        /// </summary>
        class PackageEncryption : DefaultPackageDecryption
        {
            public static ICryptoTransform Encryptor(string key) =>
                CreateCryptoTransform(key, (k, iv) => cryptoProvider.CreateEncryptor(k, iv));
        }
    }
}
