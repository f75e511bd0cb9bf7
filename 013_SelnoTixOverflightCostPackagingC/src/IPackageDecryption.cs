using System.IO;

namespace SelnoTix.OverflightCost.Packaging.Core {
    /// <summary>
    /// Provides interface for reading a stream which is encrypted.
    /// </summary>
    public interface IPackageDecryption {

        /// <summary>
        /// Given a "key" based on the asset key, read the stream and return the decrypted result.
        /// </summary>
        /// <param name="key">The key to the entry in the manifest</param>
        /// <param name="source">The encrypted stream</param>
        Stream ReadEncryptedStream(string key, Stream source);
    }
}
