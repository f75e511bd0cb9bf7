/*
 * Migration action that renames one folder: it takes the old and new paths from the FromName and
 * ToName parameters and hands the move to FActionRenameFolder together with the action's backup
 * path.
 */
using System;
using System.IO;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FXmlActionRenameFolder : FXmlAction
    {
        private string m_fromFolderName;
        private string m_toFolderName;

        #region Constructor/Destructor

        public FXmlActionRenameFolder(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_fromFolderName = GetParameterString("FromName", true, null);
            m_toFolderName = GetParameterString("ToName", true, null);
        }

        #endregion Constructor/Destructor

        #region Public methods

        protected override void ExecuteAction()
        {
            // Both checks run before anything changes: the source must exist and the target must
            // not, so a rename onto an existing folder is refused. Either failure throws, and the
            // rename is not attempted.
            if (!Directory.Exists(m_fromFolderName))
            {
                throw new Exception(String.Format("Folder '{0}' is not found and can not be renamed.", m_fromFolderName));
            }
            if (Directory.Exists(m_toFolderName))
            {
                throw new Exception(String.Format("Folder '{0}' already exists.", m_toFolderName));
            }

            FActionRenameFolder action = new FActionRenameFolder(BackupPath, m_fromFolderName, m_toFolderName);
            executeAction(action);
        }
        #endregion Public methods

        #region Properties

        public override string Type => GetType().ToString();

        #endregion Properties
    }
}
