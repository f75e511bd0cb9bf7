/*
 * Registry settings rooted at the current user hive, with the base class's Root key exposed
 * publicly.
 */
using Microsoft.Win32;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    public class FCurrentUserRegistrySettings : FRegistrySettings
    {
        public FCurrentUserRegistrySettings(string path, bool forceMissingPath = true)
            : base(Registry.CurrentUser, path, forceMissingPath)
        {
        }
		
		public FCurrentUserRegistrySettings(string path, bool forceMissingPath , bool writeable)
            : base(Registry.CurrentUser, path, forceMissingPath,writeable)
        {
        }

        /// <summary>
        /// Re-exposes the base class's Root key as a public property.
        /// </summary>
        public new RegistryKey Root => base.Root;
    }
} // ns
