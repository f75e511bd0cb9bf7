/*
 * Opens a zip package, reads its manifest entry, then deserializes each manifest-listed asset
 * whose key matches a known definition. Entries flagged as encrypted are decrypted and gunzipped
 * first. Each loader instance serves a single load: the public static Load builds it around an
 * open archive. The private Load gathers warnings into the shared messages list. ReadXmlEntry
 * never throws; a failure becomes a null result plus a message, and the messages are logged once
 * as a warning and handed to the package.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using SelnoTix.OverflightCost.Core;

namespace SelnoTix.OverflightCost.Packaging.Core {
    public class PackageLoader {
        private readonly string location;
        private readonly ZipArchive archive;
        private readonly IPackageDecryption packageDecryption;
        private readonly ICalculationLogger logger;
        /// <summary>
        /// Filled by every ReadXmlEntry call and passed by reference to the package, so it holds
        /// all warnings from this load.
        /// </summary>
        private readonly List<string> messages = new List<string>();
        private PackageLoader(string location, ZipArchive archive, IPackageDecryption packageDecryption, ICalculationLogger logger) {
            this.location = location;
            this.archive = archive;
            this.packageDecryption = packageDecryption;
            this.logger = logger;
        }

        /// <summary>
        /// With throwIfInvalid set, a package missing any of the six data sets throws. A missing
        /// manifest still returns the no-manifest package without throwing.
        /// </summary>
        private IOverflightCostSourcePackage Load(bool throwIfInvalid = false) {
            // try reading the manifest first
            var collection = PackageEntryDefinitionCollection.Default;
            var manifest = ReadManifest();
            if(manifest == null) {
                LogMessages();
                return OverflightCostSourcePackage.CreateNoManifest(location);
            }

            // cache for assets
            // key = asset key
            // value = asset CLI object (xml deserialized)
            var assetCache = new Dictionary<string, object>(manifest.Assets.Length);
            // iterate over the assets defined in the manifest
            foreach(var asset in manifest.Assets) {
                // uppercase given (realistically)
                var key = asset.Key?.ToUpper() ?? string.Empty;
                // Keys are upper-cased first, so a manifest key "parameters" finds the PARAMETERS
                // definition. The cache stores the definition's key so GetAssetEntry can find it.
                // A null from a failed read is stored as well. A key listed twice makes Add throw,
                // which Load does not catch.
                if(collection.TryGetDefinitionByKey(key, out var assetDefinition)) {
                    // read xml entry
                    var xml = ReadXmlEntry(asset, assetDefinition);
                    // add entry with definition key (in case case sensitivity is an issue)
                    assetCache.Add(assetDefinition.Key, xml);
                }
                else {
                    messages.Add("Unknown asset: " + key);
                }
            }
            LogMessages();
            var package = new OverflightCostSourcePackage(manifest, location, assetCache, messages);
            if(throwIfInvalid && !package.IsValid) {
                throw OverflightCostPackageException.InvalidPackage(location);
            }
            return package;
        }

        private void LogMessages() { 
            if(messages.Any()) {
                // All messages are joined with newlines into one warning. Nothing is logged when
                // the list is empty or no logger was given.
                logger?.Warning($"Load of OFC package '{location}' gave the following warnings:{Environment.NewLine}{string.Join(Environment.NewLine, messages)}");
            }
        }

        private Manifest ReadManifest() {
            // read definition for manifest
            var def = PackageEntryDefinitionCollection.Default.ManifestDefinition;
            // read the xml entry for the manifest
            return (Manifest)ReadXmlEntry(def.Key, def.Path, def.IsEncrypted, def.Type);
        }

        private object ReadXmlEntry(ManifestAsset asset, PackageEntryDefinition definition) {
            // Uses the manifest's key text as written, not upper-cased, because decryption hashes
            // that exact string.
            return ReadXmlEntry(asset.Key, asset.Path, asset.Encrypted, definition.Type);
        }

        private object ReadXmlEntry(string key, string path, bool encrypted, Type type) {
            try {
                var entry = archive.GetEntry(path);
                if(entry != null) {
                    var serializer = new XmlSerializer(type);
                    using var stream = entry.Open();
                    Stream useStream = stream;
                    if(encrypted) {
                        // In DefaultPackageDecryption, the first and second 16 bytes of the key
                        // string's SHA-256 become the Rijndael key and IV. The output is then
                        // gunzipped.
                        useStream = packageDecryption.ReadEncryptedStream(key, stream);
                    }
                    // DTDs are skipped and no external resources are resolved while parsing.
                    var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null };
                    using var reader = XmlReader.Create(useStream, settings);
                    return serializer.Deserialize(reader);
                }
                else {
                    logger?.Error("Entry not found: " + key + " (" + path + ")");
                    messages.Add("Entry not found: " + key + " (" + path + ")");
                }
            }
            catch(Exception x) {
                // Any failure, such as a wrong key or malformed XML, is logged, recorded as a
                // message and turned into a null result.
                logger?.Error($"Failed to read asset: {key} ({path} - encrypted: {encrypted}) - {x.ToString()}");
                messages.Add($"Failed to read asset: {key} ({path} - encrypted: {encrypted}) - {x.ToString()}");
            }
            return null;
        }

        /// <summary>
        /// Reads the overflight cost package from the provided file path.
        /// </summary>
        /// <param name="filePath">The path to the package</param>
        public static IOverflightCostSourcePackage Load(string filePath, bool throwIfInvalid = false, ICalculationLogger logger = null) {
            // File and archive are disposed on return. The package keeps only deserialized
            // objects, so it stays usable afterwards.
            using var stream = File.OpenRead(filePath);
            using var archive = new ZipArchive(stream, ZipArchiveMode.Read);
            var reader = new PackageLoader(filePath, archive, new DefaultPackageDecryption(), logger);
            return reader.Load(throwIfInvalid);
        }
    }
}
