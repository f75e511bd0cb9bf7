using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;

namespace SelnoTix.OverflightCost.Packaging.Core {
    /// <summary>
    /// Provides utilities around how to find certain parts of the document bundle.
    /// Ie, given a key it'll find a path, CLI Type and "embedded type" name string.
    /// </summary>
    public class PackageEntryDefinitionCollection : IEnumerable<PackageEntryDefinition> {
        // manifest
        private const string MANIFEST_KEY = "manifest.xml";
        // these constants must align with the manifest asset "key"s (in the manifest xml file) and their "type" values
        private const string PARAMETER_KEY = "PARAMETERS";
        private const string AUTHORITY_KEY = "AUTHORITIES";
        private const string FIR_MAPPING_KEY = "FIR_MAPPING";
        private const string EXCHANGE_RATE_KEY = "EXCHANGE_RATES";
        private const string UNIT_DEFINITION_KEY = "UNIT_DEFINITIONS";
        private const string AIRPORT_MAPPING_KEY = "AIRPORT_MAPPING";
        // root folder for assets
        private const string ASSETS_FOLDER = @"assets\";
        // these constants define the paths within the bundled zip file (when exported as an OFC package)
        private const string DEFAULT_PARAMETER_PATH = @"assets\parameters.xml";
        private const string DEFAULT_AUTHORITY_PATH = @"assets\authorities.xml";
        private const string DEFAULT_FIR_MAPPING_PATH = @"assets\firmapping.xml";
        private const string DEFAULT_EXCHANGE_RATE_PATH = @"assets\exchangerates.xml";
        private const string DEFAULT_UNIT_DEFINITION_PATH = @"assets\unitdefinitions.xml";
        private const string DEFAULT_AIRPORT_MAPPING_PATH = @"assets\airportmapping.xml";

        public static readonly PackageEntryDefinitionCollection Default;

        static PackageEntryDefinitionCollection() {
            // create default collection
            Default = new PackageEntryDefinitionCollection(
                new PackageEntryDefinition(MANIFEST_KEY, MANIFEST_KEY, string.Empty, typeof(Manifest), false),
                new PackageEntryDefinition(PARAMETER_KEY, DEFAULT_PARAMETER_PATH, "parameters", typeof(ParameterConfiguration), true),
                new PackageEntryDefinition(AUTHORITY_KEY, DEFAULT_AUTHORITY_PATH, "authorities", typeof(AuthoritySet), true),
                new PackageEntryDefinition(FIR_MAPPING_KEY, DEFAULT_FIR_MAPPING_PATH, "firmapping", typeof(FIRMappingSet), true),
                new PackageEntryDefinition(EXCHANGE_RATE_KEY, DEFAULT_EXCHANGE_RATE_PATH, "exchangerates", typeof(ExchangeRateSet), true),
                new PackageEntryDefinition(UNIT_DEFINITION_KEY, DEFAULT_UNIT_DEFINITION_PATH, "units", typeof(UnitDefinitionSet), true),
                new PackageEntryDefinition(AIRPORT_MAPPING_KEY, DEFAULT_AIRPORT_MAPPING_PATH, "airportmapping", typeof(AirportMappingSet), true));
        }

        private readonly PackageEntryDefinition[] definitions;
        private readonly IReadOnlyDictionary<Type, PackageEntryDefinition> typeLookup;
        private readonly IReadOnlyDictionary<string, PackageEntryDefinition> keyLookup;
        private readonly IReadOnlyDictionary<string, PackageEntryDefinition> dataSetTypeLookup;

        public PackageEntryDefinitionCollection(params PackageEntryDefinition[] definitions) {
            this.definitions = definitions;
            typeLookup = definitions.ToDictionary(x => x.Type);
            keyLookup = definitions.ToDictionary(x => x.Key);
            dataSetTypeLookup = definitions.ToDictionary(x => x.DataSetType);
        }

        /// <summary>
        /// Gets the key based on type.
        /// </summary>
        /// <typeparam name="T">The CLI type to retrieve the key for</typeparam>
        public string GetKeyByType<T>() {
            return GetKeyByType(typeof(T));
        }

        public string GetKeyByType(Type type) {
            if(!typeLookup.TryGetValue(type, out var result)) {
                return string.Empty;
            }
            return result.Key;
        }

        /// <summary>
        /// Indexer for the collection based on a "key".
        /// </summary>
        public PackageEntryDefinition this[string key] {
            get {
                if(!keyLookup.TryGetValue(key, out var result)) {
                    return null;
                }
                return result;
            }
        }

        internal bool TryGetDefinitionByKey(string key, out PackageEntryDefinition definition) {
            return keyLookup.TryGetValue(key, out definition);
        }

        internal bool TryGetDefinitionByDataSetType(string dataSetType, out PackageEntryDefinition definition) {
            return dataSetTypeLookup.TryGetValue(dataSetType, out definition);
        }

        /// <summary>
        /// The manifest definition.
        /// </summary>
        public PackageEntryDefinition ManifestDefinition => this[MANIFEST_KEY] ?? throw new OverflightCostPackageException("Unable to find manifest definition", null);

        public IEnumerator<PackageEntryDefinition> GetEnumerator() => ((IEnumerable<PackageEntryDefinition>)definitions).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() {
            return definitions.GetEnumerator();
        }
    }
}
