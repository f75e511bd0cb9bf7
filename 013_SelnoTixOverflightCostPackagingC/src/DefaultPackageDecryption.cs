using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.Packaging.Core {
    /// <summary>
    /// The default decryption for the overflight cost package.
    /// </summary>
    public class DefaultPackageDecryption : IPackageDecryption {
        protected const int KEY_SIZE = 16;
        protected static readonly SHA256 hasher = SHA256.Create();
        protected static readonly Rijndael cryptoProvider = Rijndael.Create();

        private static ICryptoTransform CreateDecryptor(string value) {
            return CreateCryptoTransform(value, (key, initializationVector) => cryptoProvider.CreateDecryptor(key, initializationVector));
        }

        public Stream ReadEncryptedStream(string key, Stream source) {
            var cryptor = CreateDecryptor(key);
            var decompressor = new GZipStream(new CryptoStream(source, cryptor, CryptoStreamMode.Read), CompressionMode.Decompress);
            return decompressor;
        }

        /// <summary>
        /// Computes the key and initialization vector based on the given value for the cryptoProvider
        /// </summary>
        /// <param name="value">The value to create hash from</param>
        /// <param name="cryptoTransformFactory">The function used to create the <see cref="ICryptoTransform"/> from computed key and iv</param>
        protected static ICryptoTransform CreateCryptoTransform(string value, Func<byte[], byte[], ICryptoTransform> cryptoTransformFactory) {
            byte[] bytes;
            lock (hasher) {
                bytes = hasher.ComputeHash(Encoding.ASCII.GetBytes(value));
            }
            var key = new byte[KEY_SIZE];
            var iv = new byte[KEY_SIZE];
            Buffer.BlockCopy(bytes, 0, key, 0, KEY_SIZE);
            Buffer.BlockCopy(bytes, KEY_SIZE, iv, 0, KEY_SIZE);

            var transform = cryptoTransformFactory(key, iv);
            return transform;
        }
    }
}
