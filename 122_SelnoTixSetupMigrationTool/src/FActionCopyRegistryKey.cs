namespace SelnoTix.Setup.MigrationTool
{
    using SelnoTix.Foundation.ConfigurationsFoundation;
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing copy registry key action
    /// </summary>
    public class FActionCopyRegistryKey : FActionRegistry
    {
        protected FSettingsTree m_sourceRegistryKey;

        /// <summary>
        /// Copies the sourceregistrykey to the destinationkey
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="source">the source</param>
        /// <param name="destinationPath">the destination</param>
        public FActionCopyRegistryKey(RegistryRoot root, string migrationBackupPath, FSettingsTree source, string destinationPath)
            : base(root, migrationBackupPath, destinationPath)
        {
            m_sourceRegistryKey = source;
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionCopyRegistryKey()
        {
            //stub
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            try
            {
                // Missing parent keys are created, and backed up if they already exist, before the
                // key is opened; without this the non-forcing open below would fail.
                CreateNeededKeys(parent);
                FRegistrySettings dest = GetKeySettings(false, true);

                // Only the items of the source tree are written; existing destination values that
                // the source does not name are kept.
                foreach (FSettingsItem sett in m_sourceRegistryKey.Items)
                {
                    dest.WriteSettings(sett);
                }
            }
            catch (Exception ex)
            {
                // The original exception is kept as the inner exception, and the source key name
                // is added for the log.
                throw new Exception(string.Format("Error while copying registrykey '{0}': {1}", m_sourceRegistryKey.FullName, ex.Message), ex);
            }
        }

        /// <summary>
        /// Gives information about the actions
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return string.Format("RegistryKey '{0}' copied to '{1}'", m_sourceRegistryKey.FullName, this.DestinationName);
        }
        #endregion
    }
}
