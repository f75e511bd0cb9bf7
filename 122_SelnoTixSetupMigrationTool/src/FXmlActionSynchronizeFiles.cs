/*
 * File action run in synchronize mode; the constructor refuses the subdirectory options, so it
 * works only without searching or preserving subdirectories.
 */
using System;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FXmlActionSynchronizeFiles : FXmlActionFiles
    {
        public FXmlActionSynchronizeFiles(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(FileAction.Synchronize, parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            if (SearchSubdirectories || PreserveSubdirectories)
            {
                throw new Exception("The use of SearchSubdirectories and PreserveSubdirectories in SynchronizeFiles action is not supported");
            }
        }
    }
}
