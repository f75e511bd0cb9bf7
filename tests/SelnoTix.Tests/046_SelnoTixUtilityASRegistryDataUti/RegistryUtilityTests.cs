/*
 * Exercises RegistryUtility, which takes registry entries as flat groups of four strings (key,
 * value name, value, .NET type name). It turns them into typed entries, writes them through the
 * WriteRegistryData helper program and reads them back to check. Command-line text is split into
 * such strings by ToCommandLineArray. Tests that touch the registry work under a fresh GUID-named
 * subkey of HKEY_CURRENT_USER and delete it in finally.
 */
using System;
using Microsoft.Win32;
using SelnoTix.Utility.ASRegistryDataUtility;
using SelnoTix.Utility.ASStringUtility;
using Xunit;

namespace SelnoTix.Tests.ASRegistryDataUtility
{
    public class RegistryUtilityTests
    {
        [Fact]
        public void WriteAsAdministratorWritesThroughTheHelperAndReadsBack()
        {
            // WriteRegistryData.exe is built beside the tests, in the current directory where 046 starts it
            var subKey = @"Software\SelnoTixTests\" + Guid.NewGuid().ToString("N");
            var key = @"HKEY_CURRENT_USER\" + subKey;
            try
            {
                // Three groups of four in one command line; the quotes keep "C:\PPS 8", space and
                // all, as a single argument.
                var result = RegistryUtility.WriteRegistryDataAsAdministrator($@"""{key}"" ""Enabled"" ""True"" ""System.Boolean"" ""{key}"" ""Count"" ""42"" ""System.Int32"" ""{key}"" ""Dir"" ""C:\PPS 8"" ""System.String""");
                Assert.True(result.Status, result.Message);
                Assert.Equal(string.Empty, result.Message);
                Assert.Equal(@"C:\PPS 8", Registry.GetValue(key, "Dir", null));
                // The Int32 value reads back as a boxed int, 42.
                Assert.Equal(42, Registry.GetValue(key, "Count", null));

                // a value the helper cannot write fails the read-back check
                var failed = RegistryUtility.WriteRegistryDataAsAdministrator($@"""HKEY_NOWHERE\X"" ""A"" ""1"" ""System.Int32""");
                Assert.False(failed.Status);
                Assert.Equal("Error setting RegistryData!", failed.Message);
            }
            finally
            {
                Registry.CurrentUser.DeleteSubKeyTree(subKey, false);
            }
        }

        [Fact]
        public void BuildsTypedEntriesFromGroupsOfFour()
        {
            // The last group names no type, so only four entries are built.
            var list = RegistryUtility.BuildRegistryDataList(new[]
            {
                @"HKEY_CURRENT_USER\Software\PPS8", "Flag", "True", "System.Boolean",
                @"HKEY_CURRENT_USER\Software\PPS8", "Count", "42", "System.Int32",
                @"HKEY_CURRENT_USER\Software\PPS8", "Big", "5000000000", "System.Int64",
                @"HKEY_CURRENT_USER\Software\PPS8", "Path", @"C:\PPS", "System.String",
                @"HKEY_CURRENT_USER\Software\PPS8", "NoType", "x", "",
            });

            Assert.Equal(4, list.Count);
            Assert.Equal(true, list[0].Value);
            Assert.Equal(42, list[1].Value);
            Assert.Equal(5000000000L, list[2].Value);
            Assert.Equal(@"C:\PPS", list[3].Value);
            // The test expects Boolean, Int32 and Int64 values all to get the DWord kind.
            Assert.Equal(new[] { RegistryValueKind.DWord, RegistryValueKind.DWord, RegistryValueKind.DWord, RegistryValueKind.String },
                list.ConvertAll(d => d.Kind).ToArray());
            Assert.Equal("Count", list[1].Name);

            // Three strings make no full group of four, so the list is empty.
            Assert.Empty(RegistryUtility.BuildRegistryDataList(new[] { "key", "name", "1" }));
        }

        [Fact]
        public void CommandLineKeepsQuotedPathsAndEscapedQuotes()
        {
            // the form the settings wizards build: each value quoted, backslashes doubled before a quote
            var args = @"""HKEY_CURRENT_USER\Software\PPS 8"" ""Dir"" ""C:\\"" ""System.String"" Name ""say \""hi\"""" """" x".ToCommandLineArray();
            // Windows command-line rules: "C:\\" before a closing quote gives C:\, \" gives a
            // literal quote, and "" gives an empty argument.
            Assert.Equal(new[] { @"HKEY_CURRENT_USER\Software\PPS 8", "Dir", @"C:\", "System.String", "Name", "say \"hi\"", "", "x" }, args);
        }

        [Fact]
        public void ValidatesValuesAgainstTheRegistry()
        {
            var subKey = @"Software\SelnoTixTests\" + Guid.NewGuid().ToString("N");
            var key = @"HKEY_CURRENT_USER\" + subKey;
            // Seeded values to check against: DWord 1 is expected to match the Boolean text True.
            Registry.SetValue(key, "Enabled", 1, RegistryValueKind.DWord);
            Registry.SetValue(key, "Account", "EDDF", RegistryValueKind.String);
            try
            {
                Assert.True(RegistryUtility.ValidateSetRegistryData(new[] { key, "Enabled", "True", "System.Boolean", key, "Account", "EDDF", "System.String" }));
                // Every group must match: one wrong string value makes the whole check false.
                Assert.False(RegistryUtility.ValidateSetRegistryData(new[] { key, "Enabled", "True", "System.Boolean", key, "Account", "LOWW", "System.String" }));
                Assert.False(RegistryUtility.ValidateSetRegistryData(new[] { key, "Missing", "1", "System.Int32" }));
                // A missing value name and an unknown hive both fail the check rather than
                // throwing.
                Assert.False(RegistryUtility.ValidateSetRegistryData(new[] { @"HKEY_NOWHERE\X", "A", "1", "System.Int32" }));
            }
            finally
            {
                Registry.CurrentUser.DeleteSubKeyTree(subKey);
            }
        }
    }
}
