namespace SelnoTix.Setup.MigrationTool
{
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// class handling a single action
    /// </summary>
    [XmlInclude(typeof(FActionHttpGetFile))]
    [XmlInclude(typeof(FActionCopyFile))]
    [XmlInclude(typeof(FActionRegistryKeyBackup))]
    [XmlInclude(typeof(FActionCopyRegistryKey))]
    [XmlInclude(typeof(FActionCreateDirectory))]
    [XmlInclude(typeof(FActionCreateRegistryKey))]
    [XmlInclude(typeof(FActionCreateRegistryValue))]
    [XmlInclude(typeof(FActionRegistry))]
    [XmlInclude(typeof(FActionDeleteDirectory))]
    [XmlInclude(typeof(FActionDeleteFile))]
    [XmlInclude(typeof(FActionDeleteRegistryKey))]
    [XmlInclude(typeof(FActionNoOperation))]
    [XmlInclude(typeof(FActionRenameFolder))]
    [XmlInclude(typeof(FActionSpecialMoveRegistryKeyCredentials))]
    [XmlInclude(typeof(FActionSql))]
    public abstract class FAction
    {
        /// <summary>
        /// BackupName, BackupPath and DestinationName are public read/write so XmlSerializer can
        /// round-trip an action through the parameterless constructors; every concrete action must
        /// be listed in the XmlInclude attributes above.
        /// </summary>
        private string m_backupName;
        private string m_destinationName;
        private string m_backupPath;

        /// <summary>
        /// Gets and sets the backupfile name
        /// </summary>
        public string BackupName
        {
            get { return m_backupName; }
            set { m_backupName = value; }
        }

        /// <summary>
        /// Gets and sets the backup path
        /// </summary>
        public string BackupPath
        {
            get { return m_backupPath; }
            set { m_backupPath = value; }
        }

        /// <summary>
        /// Gets and sets the destinationname
        /// </summary>
        public string DestinationName
        {
            get { return m_destinationName; }
            set { m_destinationName = value; }
        }

        public abstract string GetBackupName(Guid guid);

        /// <summary>
        /// Makes an action but does not execute it
        /// </summary>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="destinationName">the destination</param>
        public FAction(string migrationBackupPath, string destinationName)
        {
            m_destinationName = destinationName;
            m_backupPath = migrationBackupPath;

            // This virtual call runs before the derived constructor body, so GetBackupName can
            // only rely on BackupPath and DestinationName, which are set just above; fields of the
            // derived class are still unset here.
            m_backupName = GetBackupName(System.Guid.NewGuid());
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FAction()
        {
            //stub
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected abstract void ExecuteActionCode(FMigrationHandler parent);

        /// <summary>
        /// Executes an action
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        /// <param name="ignoreErrors">determines if errors must be ignored</param>
        public void Execute(FMigrationHandler parent, bool ignoreErrors)
        {
            // Only failures inside ExecuteActionCode are caught; with ignoreErrors the message is
            // logged and the action counts as finished, so the caller cannot tell it failed.
            try
            {
                ExecuteActionCode(parent);
            }
            catch (Exception ex)
            {
                if (ignoreErrors)
                {
                    parent.Log.AddIgnoredError(ex.Message);
                }
                else
                {
                    // A bare throw keeps the original stack trace for the caller.
                    throw;
                }
            }
        }

        /// <summary>
        /// Makes a rollbac from befor the action was performed
        /// </summary>
        public abstract void RollBack();

        public abstract override string ToString();

        /// <summary>
        /// The log text is always the ToString result, so changing ToString changes what is logged.
        /// </summary>
        public string ToLogString() { return ToString(); }

        #endregion
    }
}
