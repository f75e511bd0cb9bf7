using System;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides methods for performing a move-files action.
    /// </summary>
    public class FXmlActionMoveFiles : FXmlActionFiles
	{
        /// <summary>
        /// Initializes a new instance of the FXmlActionMoveFiles class.
        /// </summary>
        /// <param name="parent">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="actionParms">Action parameters.</param>
        /// <param name="defaultValues">Default values for parameters.</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action.</param>
        public FXmlActionMoveFiles(FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
			: base(FileAction.Move, parent, loader, actionParms, defaultValues, isDefaultAction)
		{
		}
	}
}
