namespace SelnoTix.Setup.MigrationTool
{
    using System;
    using System.IO;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing create directory
    /// </summary>
    public class FActionCreateDirectory : FAction
    {
        /// <summary>
        /// Creates a directory
        /// </summary>
        /// <param name="directoryName">the directoryname</param>
        public FActionCreateDirectory(string directoryName)
            : base("", directoryName)
        {
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionCreateDirectory()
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
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            // CreateDirectory also creates missing parent folders and does not fail if the folder
            // already exists.
            Directory.CreateDirectory(this.DestinationName);
        }

        /// <summary>
        /// Makes a rollback to before the action was completed
        /// </summary>
        public override void RollBack()
        {
            // Directory.Delete without recursion throws if the folder is no longer empty at
            // rollback time.
            Directory.Delete(this.DestinationName);
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Example: C:\a\b gives name 'b' in 'C:\a' (and /a/b 'b' in '/a').
            return string.Format("Directory '{0}' created in '{1}'", System.IO.Path.GetFileName(this.DestinationName), System.IO.Path.GetDirectoryName(this.DestinationName));
        }

        #endregion
    }
}
