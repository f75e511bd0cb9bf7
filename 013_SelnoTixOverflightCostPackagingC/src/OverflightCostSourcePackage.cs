/*
 * Holds the result of one package load as a read-only view over a dictionary of deserialized
 * assets keyed by manifest key. Each typed property resolves its key through
 * PackageEntryDefinitionCollection.Default on every access and then looks that key up in the
 * dictionary. Nothing is computed or cached beyond what the loader passed in. Identity and
 * timestamp come from the manifest, which is null when no manifest could be read.
 */
using System;
using System.Collections.Generic;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;

namespace SelnoTix.OverflightCost.Packaging.Core {
    internal class OverflightCostSourcePackage : IOverflightCostSourcePackage {
        /// <summary>
        /// Keyed by definition keys such as PARAMETERS. A value is null when the asset was listed
        /// but could not be read.
        /// </summary>
        private readonly IReadOnlyDictionary<string, object> assets;

        internal OverflightCostSourcePackage(Manifest manifest, string location, IReadOnlyDictionary<string, object> assets, IReadOnlyList<string> messages) {
            Manifest = manifest;
            Location = location;
            Messages = messages;
            this.assets = assets;
        }
            
        public Manifest Manifest {
            get;
            private set;
        }

        /// <summary>
        /// Falls back to Guid.Empty, and Timestamp to DateTime.MinValue, for a package built by
        /// CreateNoManifest.
        /// </summary>
        public Guid Id => Manifest?.Id ?? Guid.Empty;

        public DateTime Timestamp => Manifest?.Timestamp ?? DateTime.MinValue;

        public string Location {
            get;
            private set;
        }

        public IReadOnlyList<string> Messages {
            get;
            private set;
        }

        public ParameterConfiguration ParameterConfiguration {
            get {
                return GetAssetEntry<ParameterConfiguration>();
            }
        }

        public FIRMappingSet FIRMapping {
            get {
                return GetAssetEntry<FIRMappingSet>();
            }
        }

        public AirportMappingSet AirportMapping {
            get {
                return GetAssetEntry<AirportMappingSet>();
            }
        }

        public AuthoritySet AuthoritySet {
            get {
                return GetAssetEntry<AuthoritySet>();
            }
        }

        public ExchangeRateSet ExchangeRateSet {
            get {
                return GetAssetEntry<ExchangeRateSet>();
            }
        }

        public UnitDefinitionSet UnitDefinitionSet {
            get {
                return GetAssetEntry<UnitDefinitionSet>();
            }
        }

        /// <summary>
        /// An unregistered T gets an empty key, which matches nothing stored here, so default is
        /// returned. A stored null from an unreadable entry casts to null for reference types.
        /// </summary>
        public T GetAssetEntry<T>() {
            // get the entry key by type
            var key = PackageEntryDefinitionCollection.Default.GetKeyByType<T>();
            // try to get the asset, otherwise return default
            if(!assets.TryGetValue(key, out var value)) return default;
            return (T) value;
        }

        /// <summary>
        /// True only when all six data sets are present and non-null. Each check runs its own key
        /// resolution and dictionary lookup.
        /// </summary>
        public bool IsValid => (
            ParameterConfiguration != null &&
            FIRMapping != null &&
            AirportMapping != null &&
            AuthoritySet != null &&
            ExchangeRateSet != null &&
            UnitDefinitionSet != null);

        /// <summary>
        /// An empty asset dictionary makes IsValid false. The single message here replaces whatever
        /// the loader had collected.
        /// </summary>
        internal static IOverflightCostSourcePackage CreateNoManifest(string location) {
            return new OverflightCostSourcePackage(null, location, new Dictionary<string, object>(0), new [] { "No manifest found" });
        }
    }
}
