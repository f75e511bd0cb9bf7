namespace SelnoTix.Setup.MigrationTool
{
    using System.IO;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing rename folder
    /// </summary>
    public class FActionRenameFolder : FAction
    {
        private string m_fromName;

        /// <summary>
        /// Renames a folder
        /// </summary>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="fromName">the name to rename from</param>
        /// <param name="newName">the name to rename to</param>
        public FActionRenameFolder(string migrationBackupPath, string fromName, string newName)
            : base(migrationBackupPath, newName)
        {
            m_fromName = fromName;
        }

        /// <summary>
        /// Gets the name of the original.
        /// </summary>
        /// <value>
        /// The name of the original.
        /// </value>
        public string OriginalName
        {
            get
            {
                return m_fromName;
            }
            set
            {
                m_fromName = value;
            }
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionRenameFolder()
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
            // The target must not exist already, or Directory.Move throws.
            Directory.Move(m_fromName, this.DestinationName);
        }

        /// <summary>
        /// Makes a rollback to befor the action was completed
        /// </summary>
        public override void RollBack()
        {
            // Rollback moves the folder back, which fails if OriginalName was recreated in the
            // meantime.
            Directory.Move(this.DestinationName, this.OriginalName);
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return string.Format("Folder '{0}' renamed/moved to '{1}'", this.OriginalName, this.DestinationName);
        }

        #endregion
    }
}
