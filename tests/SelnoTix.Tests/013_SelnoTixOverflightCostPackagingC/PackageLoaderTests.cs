/*
 * Round-trips tariff packages written by OfcTestData.WritePackage through PackageLoader. A
 * complete package loads as valid with its assets decrypted. A manifest entry without its file
 * makes the package invalid, and a zip without manifest.xml is rejected. Passing true to Load
 * turns an invalid package into an OverflightCostPackageException.
 */
using System;
using System.IO;
using System.IO.Compression;
using SelnoTix.OverflightCost.Packaging.Core;
using Xunit;

namespace SelnoTix.Tests.OverflightCost
{
    /// <summary>
    /// The tests join the named shared collection, so xUnit does not run them in parallel with
    /// other tests in it.
    /// </summary>
    [Collection(SelnoTix.Tests.DomainASLocation.Installation.Collection)]
    public class PackageLoaderTests
    {
        /// <summary>
        /// Each call gives a fresh directory, which WritePackage creates, so tests never share a
        /// file.
        /// </summary>
        static string NewPath() => Path.Combine(Path.GetTempPath(), "ofc013-" + Guid.NewGuid().ToString("N"), "tariff.zip");

        [Fact]
        public void PackageAssetsAreDecryptedAndRead()
        {
            var stamp = new DateTime(2026, 3, 1, 0, 0, 0, DateTimeKind.Utc);
            var package = PackageLoader.Load(OfcTestData.WritePackage(NewPath(), stamp), true);
            Assert.True(package.IsValid);
            Assert.Empty(package.Messages);
            // The timestamp is compared after ToUniversalTime, so the check holds whatever
            // DateTimeKind the loaded value carries.
            Assert.Equal(stamp, package.Timestamp.ToUniversalTime());
            Assert.Equal("DEAPT", package.AuthoritySet.Authorities[2].Code);
            Assert.Equal(1.1, package.ExchangeRateSet.ExchangeRates[0].Rate);
            // GetAssetEntry returns the very instance exposed by the typed property.
            Assert.Same(package.FIRMapping, package.GetAssetEntry<SelnoTix.OverflightCost.XmlSchema.FirSchema.FIRMappingSet>());
        }

        [Fact]
        public void MissingAssetMakesThePackageInvalid()
        {
            var path = OfcTestData.WritePackage(NewPath(), DateTime.UtcNow, "EXCHANGE_RATES");
            var package = PackageLoader.Load(path);
            Assert.False(package.IsValid);
            // The manifest still names EXCHANGE_RATES even though no entry was written for it.
            Assert.Contains(package.Messages, x => x.StartsWith("Entry not found: EXCHANGE_RATES"));
            Assert.Throws<OverflightCostPackageException>(() => PackageLoader.Load(path, true));
        }

        [Fact]
        public void ZipWithoutManifestIsNoPackage()
        {
            var path = NewPath();
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            using (var zip = new ZipArchive(File.Create(path), ZipArchiveMode.Create))
                zip.CreateEntry("readme.txt");
            var package = PackageLoader.Load(path);
            Assert.False(package.IsValid);
            Assert.Equal(new[] { "No manifest found" }, package.Messages);
        }
    }
}
