/*
 * Carries the three values Config needs for per-user roots: the shared folder holding one
 * subfolder per ICAO_ID, the configuration API base address, and the offline cache root.
 */
using System.IO;

namespace SelnoTix.Business.Configuration
{
    public class ConfigurationPrerequisites
    {
        public DirectoryInfo PPS8SharedFolderPath { get; }
        public string ConfigurationApiEndPoint { get; }
        public DirectoryInfo OfflineCacheFolderPath { get; }

        public ConfigurationPrerequisites(DirectoryInfo pps8SharedFolderPath, string configurationApiEndPoint, DirectoryInfo offlineCacheFolderPath)
        {
            PPS8SharedFolderPath = pps8SharedFolderPath;
            ConfigurationApiEndPoint = configurationApiEndPoint;
            OfflineCacheFolderPath = offlineCacheFolderPath;
        }
    }
}
