namespace SelnoTix.Setup.MigrationTool
{
    using System.Xml.Serialization;

    /// <summary>
    /// class representing no operation
    /// </summary>
    public class FActionNoOperation : FAction
    {
        /// <summary>
        /// makes a no operation action
        /// </summary>
        /// <param name="text"></param>
        public FActionNoOperation(string text)
            : base("", text)
        {
        }

        /// <summary>
        /// Gets the text
        /// </summary>
        public string Text
        {
            get
            {
                return DestinationName;
            }
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionNoOperation()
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
            //stub
        }

        /// <summary>
        /// Makes a rollback to before the action was completed
        /// </summary>
        public override void RollBack()
        {
            //stub
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // The text is returned as is and becomes the log line.
            return DestinationName;
        }

        #endregion
    }
}
