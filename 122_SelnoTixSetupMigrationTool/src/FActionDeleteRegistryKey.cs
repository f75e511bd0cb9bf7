namespace SelnoTix.Setup.MigrationTool
{
    using SelnoTix.Foundation.ConfigurationsFoundation;
    using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing delete registry key
    /// </summary>
    public class FActionDeleteRegistryKey : FActionRegistry
    {
        /// <summary>
        /// This flag is only reported by ToString; it is not serialized state that rollback uses.
        /// </summary>
        private bool success = false;

        /// <summary>
        /// Deletes a registry key
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="key">the key</param>
        public FActionDeleteRegistryKey(RegistryRoot root, string migrationBackupPath, string key)
            : base(root, migrationBackupPath, key)
        {
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionDeleteRegistryKey()
        {
            //stub
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            if (parent == null)
            {
                throw new ArgumentNullException("parent");
            }

            try
            {
                FRegistrySettings settings = GetKeySettings(false, true);
                // The backup is taken and logged before the delete, so rollback can re-import the
                // key; if the backup fails, its exception leaves this catch and the key is kept.
                if (parent.RollbackLog.Enabled)
                {
                    FAction backup = new FActionRegistryKeyBackup(this.m_root, this.DestinationName, this.BackupPath);
                    backup.Execute(parent, false);
                    parent.RollbackLog.AddAction(backup);
                }
                // Failures from the configurations library are logged as ignored and are not
                // rethrown, so the action appears to succeed; success stays false and ToString
                // reports NOT.
                settings.DeleteSettings();
                success = true;
            }
            catch (SolroTecException ex)
            {
                parent.Log.AddIgnoredError(ex.ToString());
            }
        }

        /// <summary>
        /// Gives information about the actions
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Only meaningful after Execute; before that the text always says NOT deleted.
            return string.Format("RegistryKey '{0}' {1}deleted", this.DestinationName, success?"":"NOT ");
        }
        #endregion
    }
}
