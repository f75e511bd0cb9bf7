using System;
using System.Xml.Serialization;
using SelnoTix.OverflightCost.XmlSchema.ParameterSchema;
using SelnoTix.OverflightCost.XmlSchema.AirportSchema;
using SelnoTix.OverflightCost.XmlSchema.AuthoritySchema;
using SelnoTix.OverflightCost.XmlSchema.ExchangeRateSchema;
using SelnoTix.OverflightCost.XmlSchema.FirSchema;
using SelnoTix.OverflightCost.XmlSchema.UnitSchema;


namespace SelnoTix.OverflightCost.Packaging.Core {
    /// <summary>
    /// Defines an entry within an overflight cost package.
    /// </summary>
    public class PackageEntryDefinition {

        /// <summary>
        /// Constructs a package entry definition.
        /// </summary>
        /// <param name="key">The key for the entry</param>
        /// <param name="path">The path to the entry</param>
        /// <param name="dataSetType">The type of the dataset</param>
        /// <param name="type">The CLI type (the serializable type)</param>
        /// <param name="isEncrypted">Flag to determine if asset is encrypted</param>
        public PackageEntryDefinition(string key, string path, string dataSetType, Type type, bool isEncrypted) {
            Key = key;
            Path = path;
            DataSetType = dataSetType;
            Type = type;
            IsEncrypted = isEncrypted;
        }

        /// <summary>
        /// The key which is used in the manifest.
        /// </summary>
        public string Key {
            get;
            private set;
        }

        /// <summary>
        /// The path within the package.
        /// </summary>
        public string Path {
            get;
            private set;
        }

        /// <summary>
        /// The embedded data type (refer to DataSetDocument).
        /// </summary>
        public string DataSetType {
            get;
            private set;
        }

        /// <summary>
        /// The CLI type.
        /// </summary>
        public Type Type {
            get;
            private set;
        }

        /// <summary>
        /// If the entry is encrypted or not.
        /// </summary>
        public bool IsEncrypted {
            get;
            private set;
        }
    }
}
