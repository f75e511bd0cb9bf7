using System;
using System.Linq;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.Packaging.Core {
    /// <summary>
    /// The manifest document for the overflight cost package.
    /// </summary>
    [XmlRoot("overflightCostManifest")]
    [Serializable]
    public class Manifest {
        /// <summary>
        /// The ID for the assets (rather than the ID of the manifest).
        /// </summary>
        [XmlAttribute("id")]
        public Guid Id {
            get;
            set;
        }

        /// <summary>
        /// Gets / sets the timestamp.
        /// </summary>
        [XmlAttribute("timestamp")]
        public DateTime Timestamp {
            get;
            set;
        }

        /// <summary>
        /// The assets for the zip file.
        /// </summary>
        [XmlArray("assets")]
        [XmlArrayItem("asset")]
        public ManifestAsset[] Assets {
            get;
            set;
        }
    }

    /// <summary>
    /// An asset from the manifest.
    /// </summary>
    public class ManifestAsset {

        /// <summary>
        /// Gets / sets the path for the asset.
        /// </summary>
        [XmlAttribute("path")]
        public string Path {
            get;
            set;
        }

        /// <summary>
        /// Gets / sets the key for the asset.
        /// </summary>
        [XmlAttribute("key")]
        public string Key {
            get;
            set;
        }

        /// <summary>
        /// Gets / sets a flag to determine if the entry is encrypted.
        /// </summary>
        [XmlAttribute("encrypted")]
        public bool Encrypted {
            get;
            set;
        }

        /// <summary>
        /// Gets / sets the type for the asset.
        /// </summary>
        [XmlAttribute("type")]
        public string Type {
            get;
            set;
        }
    }
}
