/*
 * Resolves the paths of small per-user files that remember the last value used for a filter, an
 * aircraft, a search field, an export file name and an import file name. Every getter first calls
 * GetLastUsedValuesDirectory, which creates the folder chain under the local application data
 * folder if needed. It then joins a fixed file name onto that folder and, unless told not to,
 * creates the file empty. Callers read and write the returned path themselves; the helper holds no
 * state and writes nothing but that empty placeholder.
 */
using System;
using System.IO;

namespace SelnoTix.RouteEditor.ViewModel.Helpers
{
    internal class LastUsedSettingsHelper
    {
        /// <summary>
        /// Fixed file names inside the route editor folder, one for each getter below.
        /// </summary>
        private const string LastUsedFilterFileName = "LastUsedFilter.pps";
        private const string LastUsedAircraftFileName = "LastUsedAircraft.pps";
        private const string LastUsedSearchFieldFileName = "LastUsedSearchField.pps";
        private const string LastUsedExportFileName = "LastUsedExportFileName.pps";
        private const string LastUsedImportFileName = "LastUsedImportFileName.pps";

        internal static string GetLastUsedFilterFileName(bool createIfNotExists = true)
        {
            // Ensure the folder exists
            var lastUsedDir = GetLastUsedValuesDirectory();

            // Ensure the file exists
            var filterFilename = Path.Combine(lastUsedDir.FullName, LastUsedFilterFileName);

            // With createIfNotExists false the path is returned even when no file is there yet, so
            // a reader must cope with a missing file. An existing file is never overwritten, which
            // keeps the stored value.
            if (createIfNotExists && !File.Exists(filterFilename))
            {
                // An empty file stands for no saved value, so reading it gives an empty string.
                File.WriteAllText(filterFilename, string.Empty);
            }

            return filterFilename;
        }

        internal static string GetLastUsedAircraftFileName(bool createIfNotExists = true)
        {
            // Ensure the folder exists
            var lastUsedDir = GetLastUsedValuesDirectory();

            // Ensure the file exists
            var filterFilename = Path.Combine(lastUsedDir.FullName, LastUsedAircraftFileName);

            if (createIfNotExists && !File.Exists(filterFilename))
            {
                File.WriteAllText(filterFilename, string.Empty);
            }

            return filterFilename;
        }

        internal static string GetLastUsedSearchFieldFileName(bool createIfNotExists = true)
        {
            // Ensure the folder exists
            var lastUsedDir = GetLastUsedValuesDirectory();

            // Ensure the file exists
            var filterFilename = Path.Combine(lastUsedDir.FullName, LastUsedSearchFieldFileName);

            if (createIfNotExists && !File.Exists(filterFilename))
            {
                File.WriteAllText(filterFilename, string.Empty);
            }

            return filterFilename;
        }

        /// <summary>
        /// Builds LocalApplicationData\SelnoTix\Company Route Editor, creating each level that is
        /// missing, and returns it. It runs on every getter call, so the folder is created again if
        /// it was deleted while the program ran.
        /// </summary>
        private static System.IO.DirectoryInfo GetLastUsedValuesDirectory()
        {
            var localAppData = System.IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "SelnoTix");

            if (!System.IO.Directory.Exists(localAppData))
            {
                System.IO.Directory.CreateDirectory(localAppData);
            }

            // Create a sub folder for the route editor under local app data
            var lastUsedDir = System.IO.Path.Combine(localAppData, "Company Route Editor");
            if (!System.IO.Directory.Exists(lastUsedDir))
            {
                System.IO.Directory.CreateDirectory(lastUsedDir);
            }
            return new System.IO.DirectoryInfo(lastUsedDir);
        }

        public static string GetLastUsedExportFileName(bool createIfNotExists = true)
        {
            // Ensure the folder exists
            var lastUsedDir = GetLastUsedValuesDirectory();

            // Ensure the file exists
            var exportFileName = Path.Combine(lastUsedDir.FullName, LastUsedExportFileName);

            // Same create-on-demand rule as the other getters. Here it applies to the file holding
            // the last export file name.
            if (createIfNotExists && !File.Exists(exportFileName))
            {
                File.WriteAllText(exportFileName, string.Empty);
            }

            return exportFileName;
        }

        public static string GetLastUsedImportFileName(bool createIfNotExists = true)
        {
            // Ensure the folder exists
            var lastUsedDir = GetLastUsedValuesDirectory();

            // Ensure the file exists
            var importFileName = Path.Combine(lastUsedDir.FullName, LastUsedImportFileName);

            if (createIfNotExists && !File.Exists(importFileName))
            {
                File.WriteAllText(importFileName, string.Empty);
            }

            return importFileName;
        }
    }
}
