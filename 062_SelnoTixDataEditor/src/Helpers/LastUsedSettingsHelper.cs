/*
 * Resolves the path of a settings file kept in a SelnoTix\DataEditor folder under the user's local
 * application data. The folders are created on demand. By default the caller also gets a path that
 * already points at an existing file, possibly an empty one.
 */
using SelnoTix.DataEditor.ViewModel.Validation;
using System;
using System.IO;

namespace SelnoTix.DataEditor.Helpers
{
    public class LastUsedSettingsHelper
    {
        const string LastUsedDataEditorExportDirectoryFileName = "LastUsedDataEditorExportDirectory.pps";

        /// <summary>
        /// With createIfNotExists false the returned file may not exist yet. The folders are still
        /// created in either case, because GetLastUsedValuesDirectory always creates them.
        /// </summary>
        internal static string GetLastUsedDataEditorExportDirectoryFileName(bool createIfNotExists = true)
        {
            string lastUsedSettingsFileName = Path.Combine(GetLastUsedValuesDirectory().FullName, LastUsedDataEditorExportDirectoryFileName);

            // An empty file is written only when none exists, so a value saved earlier is never
            // overwritten here.
            if (createIfNotExists && !File.Exists(lastUsedSettingsFileName))
            {
                File.WriteAllText(lastUsedSettingsFileName, string.Empty);
            }

            return lastUsedSettingsFileName;
        }

        /// <summary>
        /// Creates the SelnoTix\DataEditor folder chain on first use.
        /// </summary>
        static DirectoryInfo GetLastUsedValuesDirectory()
        {
            var selnoTixDir = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SelnoTix");

            if (!Directory.Exists(selnoTixDir))
            {
                Directory.CreateDirectory(selnoTixDir);
            }

            var dataEditerDir = Path.Combine(selnoTixDir, "DataEditor");

            if (!Directory.Exists(dataEditerDir))
            {
                Directory.CreateDirectory(dataEditerDir);
            }

            return new DirectoryInfo(dataEditerDir);
        }
    }
}
