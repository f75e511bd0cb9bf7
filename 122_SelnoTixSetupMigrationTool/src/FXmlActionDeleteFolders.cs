using System;
using System.IO;
using System.Xml;
using System.Linq;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides methods for performing a delete-folders action.
    /// </summary>
    public class FXmlActionDeleteFolders : FXmlAction
    {
        private string m_Foldername = null;
        private int m_OlderThanDays = 0;

        /// <summary>
        /// Initializes a new instance of the FXmlActionDeleteFolders class.
        /// </summary>
        /// <param name="parent">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="actionParms">Action parameters.</param>
        /// <param name="defaultValues">Default values for parameters.</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action.</param>
        public FXmlActionDeleteFolders(FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_Foldername = GetParameterString("Foldername", true);
            m_OlderThanDays = GetParameterInt("OlderThanDays", false);
        }

        /// <summary>
        /// Deletes all empty folders matching the folder name parameter.
        /// </summary>
        protected override void ExecuteAction()
        {
            // Zero disables the age check. Otherwise a folder must have been created before
            // midnight this many days back.
            DateTime deleteBefore = System.DateTime.Today.AddDays(0 - m_OlderThanDays);

            string fileName = Path.GetFileName(m_Foldername);
            string directoryName = Path.GetDirectoryName(m_Foldername);

            string[] directories;
            // Handle wildcards
            if (!fileName.Contains('*'))
            {
                directories = new string[] { m_Foldername };
            }
            else
            {
                // The wildcard is matched only against direct children of the parent folder, never
                // deeper.
                directories = Directory.GetDirectories(directoryName, fileName);
            }

            foreach (string directory in directories)
            {
                DirectoryInfo di = new DirectoryInfo(directory);
                // The age check uses CreationTime here, while the delete-files action uses the
                // last write time.
                if (m_OlderThanDays == 0 || di.CreationTime < deleteBefore)
                {
                    DeleteDirectory(directory);
                }
            }
        }

        /// <summary>
        /// Deletes a directory and all subdirectories.
        /// </summary>
        /// <param name="path">Directory to delete.</param>
        private void DeleteDirectory(string path)
        {
            // A missing folder is logged as an ignored error, so a listed folder that is absent
            // does not fail the action.
            if (!Directory.Exists(path))
            {
                MigrationHandler.Log.AddIgnoredError($"Directory '{path}' did not exist and delete was ignored.");
                return;
            }
            // Children are emptied depth first, so every file and folder passes through its own
            // backed-up delete action before its parent is removed.
            string[] subDirs = Directory.GetDirectories(path, "*", SearchOption.TopDirectoryOnly);
            foreach (string subDir in subDirs)
            {
                DeleteDirectory(subDir);
            }
            string[] fileNames = Directory.GetFiles(path, "*", SearchOption.TopDirectoryOnly);
            foreach (string fileName in fileNames)
            {
                FActionDeleteFile action = new FActionDeleteFile(BackupPath, fileName);
                executeAction(action);
                SetHasDoneUpdates();
            }
            FActionDeleteDirectory actionD = new FActionDeleteDirectory(BackupPath, path);
            executeAction(actionD);
            SetHasDoneUpdates();
        }

        /// <summary>
        /// Returns a string identifying the FXmlAction instance.
        /// </summary>
        public override string Type
        {
            get { return this.GetType().ToString(); }
        }
    }
}
