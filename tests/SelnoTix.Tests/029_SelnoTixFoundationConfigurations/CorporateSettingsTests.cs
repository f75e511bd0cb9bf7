/*
 * Checks that an XML corporate settings file is read as a tree of named groups and leaf values
 * that the source never writes back to, and that a tree saved through the store under a German
 * culture can be read back through the controller singleton. Each test uses its own temporary XML
 * file, which Dispose deletes.
 */
using System;
using System.Globalization;
using System.IO;
using System.Threading;
using SelnoTix.Foundation.ConfigurationsFoundation;
using Xunit;

namespace SelnoTix.Tests.ConfigurationsFoundation
{
    public class CorporateSettingsTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance for each test, so the GUID gives every test its own file even
        /// when tests run in parallel.
        /// </summary>
        private readonly string file = Path.Combine(Path.GetTempPath(), "CorporateSettings-" + Guid.NewGuid().ToString("N") + ".xml");

        /// <summary>
        /// File.Delete does not throw when the file is missing, so cleanup also works for a test
        /// that never wrote it.
        /// </summary>
        public void Dispose() => File.Delete(file);

        [Fact]
        public void SettingsSource_GivesTheFileAsATreeAndIgnoresUpdateValue()
        {
            // The comment node checks that non-setting nodes are skipped. The nested Printing
            // element checks that an element holding settings becomes a child group.
            const string xml = "<CorporateSettings><!-- note --><SettingsDivision Name=\"Features\"><Settings>" +
                               "<Setting Key=\"ShowMap\" Value=\"1\"/><Printing><Setting Key=\"Copies\" Value=\"2\"/></Printing>" +
                               "</Settings></SettingsDivision></CorporateSettings>";
            File.WriteAllText(file, xml);
            FSettings source = new FCorporateSettings(file);

            var tree = (FSettingsTree)source.GetAllSettings();
            FSettingsTree features = tree.FindNode("Features");
            Assert.Equal("1", features.GetValue("ShowMap", ""));
            Assert.Equal("2", features.FindNode("Printing").GetValue("Copies", ""));
            // FullName joins the group names with backslashes, starting at the root element.
            Assert.Equal(@"CorporateSettings\Features\Printing", features.FindNode("Printing").FullName);

            source.UpdateValue(features.FindData("ShowMap"), "0");
            // The file text is unchanged, so UpdateValue on this source stores nothing.
            Assert.Equal(xml, File.ReadAllText(file));
        }

        [Fact]
        public void SaveTree_WritesDivisionsThatTheControllerReadsBack()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // Under de-DE, 1.5 would format as "1,5" by default. Reading "1.5" back below shows
            // that the save does not use the current culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                var store = new FCorporateSettings(file);
                var root = new FSettingsTree("CorporateSettings", null, store);
                var fuel = new FSettingsTree("FuelPrice", root);
                var taxi = new FSettingsTree("Taxi", fuel);
                root.AddItem(fuel);
                fuel.AddItem(new FSettingsLeaf("Price", 1.5d, fuel));
                fuel.AddItem(taxi);
                taxi.AddItem(new FSettingsLeaf("Minutes", 12, taxi));
                fuel.AddItem(new FSettingsTree("Empty", fuel));
                store.SaveTree(root);
            }
            finally
            {
                // The culture is restored in finally so that a failing save does not leave later
                // tests running under de-DE.
                Thread.CurrentThread.CurrentCulture = culture;
            }

            // Passing true forces a fresh read. The Same/NotSame checks below show that false
            // returns the cached tree and true builds a new one.
            var read = (FSettingsTree)FSettingsController.Instance().CorporateSettings(file, true);
            FSettingsTree fuelRead = read.FindNode("FuelPrice", false);
            Assert.Equal("1.5", fuelRead.GetValue("Price", ""));
            Assert.Equal("12", fuelRead.FindNode("Taxi").GetValue("Minutes", ""));
            // The Empty group has no values and is absent after the round trip.
            Assert.Null(fuelRead.FindNode("Empty"));
            Assert.Same(read, FSettingsController.Instance().CorporateSettings(file, false));
            Assert.NotSame(read, FSettingsController.Instance().CorporateSettings(file, true));
        }
    }
}
