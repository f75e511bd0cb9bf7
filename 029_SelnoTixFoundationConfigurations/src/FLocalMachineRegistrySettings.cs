/*
 * Registry settings rooted at the local machine hive, opened through the given RegistryView.
 */
using Microsoft.Win32;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    public class FLocalMachineRegistrySettings : FRegistrySettings
    {
        /// <summary>
        /// On 64-bit Windows, RegistryView.Registry32 or Registry64 picks which hive view is
        /// opened; Default follows the running process.
        /// </summary>
        public FLocalMachineRegistrySettings(string path, RegistryView view = RegistryView.Default)
            : base(RegistryKey.OpenBaseKey(RegistryHive.LocalMachine,view), path)
        {
        }

		public FLocalMachineRegistrySettings( string path, bool    forceMissingPath , bool   writeable , RegistryView view = RegistryView.Default)
            : base(RegistryKey.OpenBaseKey(RegistryHive.LocalMachine,view), path, forceMissingPath,writeable)
		{}
    }
} // ns
