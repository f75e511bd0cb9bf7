namespace SelnoTix.Setup.MigrationTool
{
    using System.IO;
    using System.Xml.Serialization;

    /// <summary>
    /// class representation delete file
    /// </summary>
    public class FActionDeleteFile : FAction
    {
        /// <summary>
        /// Deletes a file
        /// </summary>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="filename">the filename</param>
        public FActionDeleteFile(string migrationBackupPath, string filename)
            : base(migrationBackupPath, filename)
        {
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionDeleteFile()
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
            // The extension of the original is kept on the backup. Example: BackupPath "C:\bak\"
            // and "x.dll" give C:\bak\<guid>.dll.
            return this.BackupPath + guid.ToString() + Path.GetExtension(this.DestinationName);
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            if (parent.RollbackLog.Enabled)
            {
                // File.Move needs the target folder to exist.
                parent.RollbackLog.CreateBackupFolder();

                // File.Move throws if BackupName already exists; the guid makes a clash unlikely.
                File.Move(this.DestinationName, this.BackupName);
            }
            else
            {
                File.Delete(this.DestinationName);
            }
        }

        /// <summary>
        /// Makes a rollback to befor the action was completed
        /// </summary>
        public override void RollBack()
        {
            // File.Move throws if a file has been placed at DestinationName since the delete.
            File.Move(this.BackupName, this.DestinationName);
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return string.Format("Existing file '{0}' deleted", this.DestinationName);
        }

        #endregion
    }
}
