/*
 * Creates the errors raised while handling overflight cost packages, each through a static factory
 * that formats a message naming the package, asset key or data set type.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.OverflightCost.Packaging.Core
{
    /// <summary>
    /// Derives from ApplicationException, so handlers catching that type also catch these.
    /// </summary>
    public class OverflightCostPackageException : ApplicationException
    {
        /// <summary>
        /// Internal, so other assemblies get instances only from the two public factories; no
        /// factory here passes an inner exception.
        /// </summary>
        internal OverflightCostPackageException(string message, Exception innerException = null) : base(message, innerException)
        {
        }

        public static OverflightCostPackageException UnknownDataSetType(string type)
        {
            return new OverflightCostPackageException($"Unknown data set type: {type}");
        }

        public static OverflightCostPackageException MissingManifest(string identifier)
        {
            return new OverflightCostPackageException($"No manifest found in the package '{identifier}'");
        }

        internal static OverflightCostPackageException UnknownAssetKey(string identifier, string key)
        {
            return new OverflightCostPackageException($"Unknown asset key '{key}' in package '{identifier}'");
        }

        internal static OverflightCostPackageException InvalidPackage(string identifier)
        {
            return new OverflightCostPackageException($"The pacakge '{identifier}' does not contain all the required assets.");
        }

        internal static OverflightCostPackageException DuplicateAssetEntry(string key)
        {
            return new OverflightCostPackageException($"Duplicate asset entry in package: {key}");
        }

        /// <summary>
        /// Joins with a bare comma: ["a","b"] gives "...bundle: a,b"; an empty sequence leaves
        /// nothing after the colon.
        /// </summary>
        internal static OverflightCostPackageException MissingRequiredAssets(IEnumerable<string> missingEntries)
        {
            return new OverflightCostPackageException($"Missing required assets from bundle: {string.Join(",", missingEntries)}");
        }
    }
}
