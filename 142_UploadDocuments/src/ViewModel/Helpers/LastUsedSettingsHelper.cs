/*
 * Gives the path of the file that stores the last directory used for document uploads, under two
 * nested folders in the user's local application data folder. Both folders are created when
 * missing. By default an empty file is also written if none exists, so callers can read it at
 * once. Passing false returns the path without creating the file.
 */
using System;
using System.IO;

namespace UploadDocuments.ViewModel.Helpers
{
    class LastUsedSettingsHelper
    {
        private const string LastUsedDocumentUploadDirectoryFileName = "LastUsedDocumentUploadDirectory.pps";

        internal static string GetLastUsedDocumentUploadDirectoryFileName(bool createIfNotExists = true)
        {
            string filePath = Path.Combine(GetLastUsedValuesDirectory().FullName, LastUsedDocumentUploadDirectoryFileName);

            if (createIfNotExists && !File.Exists(filePath))
            {
                File.WriteAllText(filePath, string.Empty);
            }

            return filePath;
        }

        private static DirectoryInfo GetLastUsedValuesDirectory()
        {
            string rootDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SelnoTix");

            if (!Directory.Exists(rootDirectory))
            {
                Directory.CreateDirectory(rootDirectory);
            }

            var appDirectory = Path.Combine(rootDirectory, "DocumentUpload");

            if (!Directory.Exists(appDirectory))
            {
                Directory.CreateDirectory(appDirectory);
            }

            return new DirectoryInfo(appDirectory);
        }
    }
}
