/*
 * Checks registry-backed settings in HKEY_CURRENT_USER. Groups and leaves persisted through the
 * controller's common settings tree read back with their value kinds, and each write raises the
 * controller's change event. The current-user store only opens a missing key when told to create
 * it. Lookups in a tree built only in memory follow their own depth rules. A GUID-based key name
 * keeps each test's data apart.
 */
using System;
using System.IO;
using Microsoft.Win32;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
using Xunit;

namespace SelnoTix.Tests.ConfigurationsFoundation
{
    /// <summary>
    /// Works in HKCU below a key of its own under SOFTWARE\SELNOTIX, removed afterwards together
    /// with SOFTWARE\SELNOTIX when the test made it.
    /// </summary>
    public class RegistrySettingsTests : IDisposable
    {
        private readonly string name = "Tests-" + Guid.NewGuid().ToString("N");
        /// <summary>
        /// This is recorded in the constructor, before any write, so Dispose removes the vendor key
        /// only if this test created it.
        /// </summary>
        private readonly bool vendorKeyExisted;

        public RegistrySettingsTests()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\SELNOTIX"))
                vendorKeyExisted = key != null;
        }

        public void Dispose()
        {
            // With false as the second argument, a subkey that was never created or was already
            // deleted does not make cleanup throw.
            Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\SELNOTIX\" + name, false);
            if (!vendorKeyExisted)
                Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\SELNOTIX", false);
        }

        [Fact]
        public void CommonSettings_PersistedGroupsAndValuesReadBackAndRaiseTheChangeEvent()
        {
            // The controller is a shared singleton, so the counter is removed in finally to keep
            // other tests from bumping it.
            FSettingsController controller = FSettingsController.Instance();
            int changes = 0;
            EventHandler counter = (s, e) => changes++;
            controller.CurrentUserSettingsChanged += counter;
            try
            {
                var group = new FSettingsTree(name, (FSettingsTree)controller.CommonSettings);
                // The group key is written before its leaves. Each of the five PersistValue calls
                // below raises one change event.
                group.PersistValue();
                new FSettingsLeaf("Count", 7, group).PersistValue();
                new FSettingsLeaf("Enabled", true, RegistryValueKind.DWord, group).PersistValue();
                new FSettingsLeaf("AccountId", 12L, group).PersistValue();
                // This leaf sits under two groups that were never persisted, and persisting it
                // creates the Modules and RunwayAnalysis keys on the way. The default deep search
                // later finds RunwayAnalysis below the group.
                new FSettingsLeaf("RWAIsEnabled", 1, RegistryValueKind.DWord, new FSettingsTree("RunwayAnalysis", new FSettingsTree("Modules", group))).PersistValue();

                // Passing false limits the search to direct children of the common settings root.
                FSettingsTree read = ((FSettingsTree)controller.CommonSettings).FindNode(name, false);
                Assert.EndsWith(@"\SELNOTIX\" + name, read.FullName, StringComparison.OrdinalIgnoreCase);
                Assert.StartsWith("HKEY_CURRENT_USER", read.FullName);
                Assert.Equal(7, read.FindData("Count").Value);
                // The bool, stored as a DWord, reads back through GetValue as the string "1".
                Assert.Equal("1", read.GetValue("Enabled", null));
                // A long is stored as a registry string, so 12L reads back as "12" rather than as
                // a number.
                Assert.Equal(RegistryValueKind.String, read.FindData("AccountId").ValueKind);
                Assert.Equal("12", read.FindData("AccountId").Value);
                Assert.Equal(1, read.FindNode("RunwayAnalysis").FindData("RWAIsEnabled").Value);
                // The five persists (the group and four leaves) give five events.
                Assert.Equal(5, changes);

                read.FindData("Count").UpdateValue("9");
                // UpdateValue is given the string "9", but the value reads back as the integer 9.
                Assert.Equal(9, ((FSettingsTree)controller.CommonSettings).FindNode(name, false).FindData("Count").Value);

                read.Delete();
                Assert.Null(((FSettingsTree)controller.CommonSettings).FindNode(name, false));
                // The update and the delete add one event each: 5 + 2 = 7.
                Assert.Equal(7, changes);
            }
            finally
            {
                controller.CurrentUserSettingsChanged -= counter;
            }
        }

        [Fact]
        public void RegistryStore_OpensOnlyExistingKeysUnlessForced()
        {
            string path = @"SOFTWARE\SELNOTIX\" + name;
            // With both flags false, a key that does not exist is not opened and the constructor
            // throws.
            Assert.Throws<SolroTecException>(() => new FCurrentUserRegistrySettings(path, false, false));

            var store = new FCurrentUserRegistrySettings(path, true, true);
            // The leaf's parent is the store's own root tree, so WriteSettings puts the value
            // directly under the store key. ReadValue then checks it through the raw registry API.
            store.WriteSettings(new FSettingsLeaf("Name", "EDDF", store.GetAllSettings()));
            Assert.Equal("EDDF", ReadValue(path, "Name"));

            store.DeleteSettings();
            // After DeleteSettings the key is gone: reopening without the flags throws, and so
            // does a second delete on the same store.
            Assert.Throws<SolroTecException>(() => new FCurrentUserRegistrySettings(path, false, false));
            Assert.Throws<SolroTecException>(() => store.DeleteSettings());
        }

        [Fact]
        public void Tree_FindsGroupsBelowByDefaultButValuesOnlyWhenAsked()
        {
            // The root has no store, so this tree exists only in memory.
            var root = new FSettingsTree("Root", null);
            var version = new FSettingsTree("8.0", root);
            var installRoot = new FSettingsTree("InstallRoot", version);
            root.AddItem(version);
            version.AddItem(installRoot);
            installRoot.AddItem(new FSettingsLeaf("AppName", "FlightPlanning", installRoot));

            // The lowercase name still matches, and the search goes down to the grandchild by
            // default.
            Assert.Same(installRoot, root.FindNode("installroot"));
            // InstallRoot is a grandchild, so the children-only search misses it.
            Assert.Null(root.FindNode("InstallRoot", false));
            Assert.Null(root.FindData("AppName"));
            // Without the deep flag, FindData does not descend, and GetValue returns the given
            // default.
            Assert.Equal("", root.GetValue("AppName", ""));
            Assert.Equal("FlightPlanning", root.FindData("AppName", true).Value);
            Assert.Equal(@"Root\8.0\InstallRoot\AppName", root.FindData("AppName", true).FullName);
            // The tree has no store to write to, so persisting throws.
            Assert.Throws<SolroTecException>(() => installRoot.PersistValue());
        }

        /// <summary>
        /// Reads straight from the registry, bypassing the settings classes, to confirm what the
        /// store actually wrote.
        /// </summary>
        private static object ReadValue(string path, string valueName)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(path))
                return key.GetValue(valueName);
        }
    }
}
