/*
 * Deletes the files that match a folder path with a wildcard file name, optionally also in
 * subfolders and only when older than a number of days, then optionally removes folders left
 * empty. The constructor reads all parameters from the action XML once. ExecuteAction later turns
 * each match into a FActionDeleteFile and each emptied folder into a FActionDeleteDirectory, and
 * runs both through executeAction with BackupPath. A folder is only considered for removal if a
 * file in it was deleted in the same run.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides methods for performing a delete-files action.
    /// </summary>
    public class FXmlActionDeleteFiles : FXmlAction
    {
        private string m_Filename = null;
        private bool m_SearchSubDirectories = false;
        private int m_OlderThanDays = 0;
        /// <summary>
        /// Read from DeleteEmptyDirectories; false when the parameter is absent.
        /// </summary>
        private bool m_DeleteEmptyFolders;

        /// <summary>
        /// Initializes a new instance of the FXmlActionDeleteFiles class.
        /// </summary>
        /// <param name="parent">Parent handler</param>
        /// <param name="loader">Parent loader</param>
        /// <param name="actionParms">Action parameters</param>
        /// <param name="defaultValues">Default values for parameters</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action</param>
        public FXmlActionDeleteFiles(FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_Filename = GetParameterString("Filename", true);
            m_SearchSubDirectories = GetParameterBool("SearchSubdirectories", false, false);
            m_DeleteEmptyFolders = GetParameterBool("DeleteEmptyDirectories", false, false);
            // When this is 0 the age filter in ExecuteAction is off and every matching file is
            // deleted.
            m_OlderThanDays = GetParameterInt("OlderThanDays", false);
        }

        /// <summary>
        /// Deletes all files matching the file name parameter.
        /// </summary>
        protected override void ExecuteAction()
        {
            SearchOption searchOption = SearchOption.TopDirectoryOnly;
            if (m_SearchSubDirectories)
            {
                searchOption = SearchOption.AllDirectories;
            }
            // The cut-off is midnight today minus the days. With 30 days, a file last written
            // before midnight 30 days ago is deleted, and one written later that day is kept.
            DateTime deleteBefore = System.DateTime.Today.AddDays(0 - m_OlderThanDays);

            // Path.GetDirectoryName gives the folder part of the pattern. A missing folder, or a
            // pattern with no folder part, ends the action quietly with nothing deleted.
            if (!Directory.Exists(Path.GetDirectoryName(m_Filename)))
            {
                return;
            }
            string[] files = Directory.GetFiles(Path.GetDirectoryName(m_Filename), Path.GetFileName(m_Filename), searchOption);
            // Holds each distinct folder of a deleted file, in order of first deletion; these are
            // the only candidates for folder removal.
            var emptyFolders = new List<string>();

            for (int i = 0; i < files.Length; i++)
            {
                if (m_OlderThanDays == 0 || File.GetLastWriteTime(files[i]) < deleteBefore)
                {
                    FActionDeleteFile action = new FActionDeleteFile(BackupPath, files[i]);
                    executeAction(action);
                    SetHasDoneUpdates();
                    var possibleEmptyFolder = Path.GetDirectoryName(files[i]);
                    if (!emptyFolders.Contains(possibleEmptyFolder))
                    {
                        emptyFolders.Add(possibleEmptyFolder);
                    }
                }
            }
            // delete empty folders
            if (m_DeleteEmptyFolders)
            {
                // Walks the candidates from last added to first. A folder is removed only if it
                // now holds no files and no subfolders, so folders that still contain kept or
                // unmatched files stay.
                for (int i = emptyFolders.Count-1; i > -1; i--)
                {
                    if (Directory.GetFiles(emptyFolders[i]).Length == 0 &&
                        Directory.GetDirectories(emptyFolders[i]).Length == 0)
                    {
                        FActionDeleteDirectory action = new FActionDeleteDirectory(BackupPath, emptyFolders[i]);
                        executeAction(action);
                    }
                }

            }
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
