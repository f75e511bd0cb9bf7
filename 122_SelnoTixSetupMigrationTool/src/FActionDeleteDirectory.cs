namespace SelnoTix.Setup.MigrationTool
{
    using System.IO;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing delete directory
    /// </summary>
    public class FActionDeleteDirectory : FAction
    {
        /// <summary>
        /// Deletes a directory
        /// </summary>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="directoryName">the directory name</param>
        public FActionDeleteDirectory(string migrationBackupPath, string directoryName)
            : base(migrationBackupPath, directoryName)
        {
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionDeleteDirectory()
        {
            //stub
        }

        /// <summary>
        /// Gets the backupname
        /// </summary>
        /// <param name="guid">the migration guid</param>
        /// <returns>the backup name</returns>
        public override string GetBackupName(System.Guid guid)
        {
            // BackupPath is joined without a separator, so it must end with a path separator.
            // Example: "C:\bak\" plus a guid gives C:\bak\<guid>.
            return this.BackupPath + guid.ToString();
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            if (parent.RollbackLog.Enabled)
            {
                // The backup folder must exist before Move, because Directory.Move does not create
                // the target's parent.
                parent.RollbackLog.CreateBackupFolder();

                // A move instead of a delete keeps the contents so that RollBack can move them
                // back.
                Directory.Move(this.DestinationName, this.BackupName);
            }
            else
            {
                // Without rollback, the folder is deleted recursively together with its
                // contents.
                Directory.Delete(this.DestinationName, true);
            }
        }

        /// <summary>
        /// Makes a rollback to before the action was completed
        /// </summary>
        public override void RollBack()
        {
            // This only works if the backup move ran; when rollback was disabled there is nothing
            // at BackupName.
            Directory.Move(this.BackupName, this.DestinationName);
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return string.Format("Existing directory '{0}' deleted", this.DestinationName);
        }

        #endregion
    }
}
