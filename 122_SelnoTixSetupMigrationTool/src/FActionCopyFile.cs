namespace SelnoTix.Setup.MigrationTool
{
    using System.IO;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing copy file action
    /// </summary>
    public class FActionCopyFile : FAction
    {
        private string m_sourceFile;

        /// <summary>
        /// Copies a file
        /// </summary>
        /// <param name="sourceFile">sourcefile</param>
        /// <param name="destinationFile">destinationfile</param>
        public FActionCopyFile(string sourceFile, string destinationFile)
            : base("", destinationFile)
        {
            m_sourceFile = sourceFile;
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionCopyFile()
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
            return "";
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent"></param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            // File.Copy without overwrite throws if the destination already exists, so an existing
            // file is never replaced.
            File.Copy(m_sourceFile, this.DestinationName);
        }

        /// <summary>
        /// Makes a rollback form befor the action was completed
        /// </summary>
        public override void RollBack()
        {
            // Rollback removes the copied file and does not restore anything, which is correct
            // only because the copy refused to overwrite.
            File.Delete(this.DestinationName);
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Only the destination folder is shown, not the destination file name.
            return string.Format("File '{0}' copied to '{1}'", m_sourceFile, Path.GetDirectoryName(this.DestinationName));
        }
        #endregion
    }
}
