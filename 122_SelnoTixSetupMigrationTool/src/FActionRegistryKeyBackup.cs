namespace SelnoTix.Setup.MigrationTool
{
    using SelnoTix.Foundation.ConfigurationsFoundation;
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing a registrykey backup
    /// </summary>
    public class FActionRegistryKeyBackup : FActionRegistry
    {
        /// <summary>
        /// Backs up a registry key
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="key">the key</param>
        /// <param name="migrationBackupPath">the backup path</param>
        public FActionRegistryKeyBackup(RegistryRoot root, string key, string migrationBackupPath)
            : base(root, migrationBackupPath, key)
        {
        }

        /// <summary>
        /// Stub
        /// </summary>
        public FActionRegistryKeyBackup()
        {
            // stub
        }

        /// <summary>
        /// Overrides the actionCode with backup actions.
        /// </summary>
        /// <param name="parent"></param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            // The key must exist; it is opened read-only and is not created.
            FRegistrySettings expo = GetKeySettings(false, false);

            // CreateBackupFolder is called whether or not rollback is enabled, so the folder
            // always exists before the export.
            parent.RollbackLog.CreateBackupFolder();

            expo.ExportToFile(this.BackupName);
        }

        /// <summary>
        /// Makes a rollback to befor the action was completed, and overrides what has been set
        /// </summary>
        public override void RollBack()
        {
            try
            {
                // The current key is cleared first so that values added after the backup do not
                // survive the import; failing to delete, for example because the key is gone, is
                // ignored.
                this.GetKeySettings(false, true).DeleteSettings();
            }
            catch (Exception)
            {
            }
            FRegistrySettings.ImportFromFile(this.BackupName);
        }

        /// <summary>
        /// Gives information about the actions
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return string.Format("RegistryKey '{0}' is backed up to '{1}'", this.DestinationName, this.BackupName);
        }
    }
}
