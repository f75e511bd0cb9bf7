using System;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides a base for classes performing file actions (copy, move etc.).
    /// </summary>
    public class FXmlActionFiles : FXmlAction
    {
        private FileAction m_action;
        private string m_FromFilename = null;
        private string m_ToDirectory = null;
        private string m_ToFilename = null;
        private bool m_SearchSubDirectories = false;
        private bool m_PreserveSubDirectories = false;
        private OverwriteExistent m_Overwrite;

        /// <summary>
        /// Performs a file action.
        /// </summary>
        /// <param name="fileAction">Type of file action. f.ex. move or copy.</param>
        /// <param name="parent">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="actionParms">Action parameters.</param>
        /// <param name="defaultValues">Default values for parameters.</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action.</param>
        public FXmlActionFiles(FileAction fileAction, FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            initialize(fileAction);
            m_SearchSubDirectories = GetParameterBool("SearchSubdirectories", false, false);
            m_PreserveSubDirectories = GetParameterBool("PreserveSubdirectories", false, false);
        }

        /// <summary>
        /// Performs a file action.
        /// </summary>
        /// <param name="fileAction">Type of file action. f.ex. move or copy.</param>
        /// <param name="parent">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="actionParms">Action parameters.</param>
        /// <param name="defaultValues">Default values for parameters.</param>
        /// <param name="searchSubdirectories">Defines if sub directories of source directory should be included.</param>
        /// <param name="preserveSubdirectories">Defines if the sub directory structure of the source directory should be preserved.</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action.</param>
        public FXmlActionFiles(FileAction fileAction, FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool searchSubdirectories, bool preserveSubdirectories, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            // This overload lets a caller fix the subdirectory settings in code instead of reading
            // them from XML.
            initialize(fileAction);
            m_SearchSubDirectories = searchSubdirectories;
            m_PreserveSubDirectories = preserveSubdirectories;
        }

        /// <summary>
        /// Both constructors share this parameter setup. Overwrite defaults to IfDifferent, and an
        /// empty ToFilename keeps the source names.
        /// </summary>
        private void initialize(FileAction fileAction)
        {
            m_action = fileAction;
            m_FromFilename = GetParameterString("FromFilename", true);
            m_ToDirectory = GetParameterString("ToDirectory", true);
            m_ToFilename = GetParameterString("ToFilename", false, "");
            // When a value is not given, this may be filled from the default action of the same
            // type.
            m_Overwrite = (OverwriteExistent)GetParameterEnum("Overwrite", typeof(OverwriteExistent), false, OverwriteExistent.IfDifferent);
        }

        protected override void ExecuteAction()
        {
            // The overload with seven arguments is inherited from FXmlAction. This class only
            // passes its own settings through.
            CopyFiles(this.FromFilename, this.ToDirectory, m_ToFilename);
        }
        /// <summary>
        /// Copies files.
        /// </summary>
        /// <param name="fromFilename">From file name. Including full path and wildcards.</param>
        /// <param name="toDirectory">To directory name.</param>
        /// <param name="toFilename">Optional file name to save files under.</param>
        internal void CopyFiles(string fromFilename, string toDirectory, string toFilename)
        {
            CopyFiles(fromFilename, toDirectory, toFilename, m_SearchSubDirectories, m_PreserveSubDirectories, m_Overwrite, m_action);
        }

        #region Properties
        /// <summary>
        /// Returns the from file name. Including full path and wildcards.
        /// </summary>
        public string FromFilename
        {
            get { return m_FromFilename; }
        }

        /// <summary>
        /// Returns the to directory name.
        /// </summary>
        internal string ToDirectory
        {
            get { return m_ToDirectory; }
        }

        /// <summary>
        /// Returns a value indicating whether the sub directory structure of the source directory should be preserved.
        /// </summary>
        protected bool PreserveSubdirectories
        {
            get { return m_PreserveSubDirectories; }
        }

        /// <summary>
        /// Returns a value indicating whether sub directories of the source directory should be included.
        /// </summary>
        protected bool SearchSubdirectories
        {
            get { return m_SearchSubDirectories; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Returns a string identifying the FXmlAction instance.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Used for log and identity text, so changing the format changes how actions show up
            // in the log.
            return base.ToString() + " " + this.FromFilename + "," + this.ToDirectory;
        }
        #endregion

        public override string Type
        {
            get { return this.GetType().ToString(); }
        }
    }
}
