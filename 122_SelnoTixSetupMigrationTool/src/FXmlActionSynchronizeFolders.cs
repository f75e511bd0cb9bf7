/*
 * Copies folders as the base action does, then prunes the destination to match the source: files
 * and folders with no same-named counterpart in the source are deleted.
 */
using System.IO;
using System.Linq;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FXmlActionSynchronizeFolders : FXmlActionCopyFolders
    {
        public FXmlActionSynchronizeFolders(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
        }

        protected override void ExecuteAction()
        {
            // Copying runs first, so pruning sees the destination after new and changed files are
            // in place.
            base.ExecuteAction();

            DeleteFilesAndFolders(Source, Destination);
        }

        /// <summary>
        /// Recurses into every destination subfolder and pairs it with the same-named source path
        /// even if that path does not exist, so an extra tree is emptied before its folder is
        /// deleted. Example: destination sub\c.txt with no source\sub deletes c.txt, then sub.
        /// </summary>
        private void DeleteFilesAndFolders(string source, string destination)
        {
            foreach (var file in Directory.GetFiles(destination))
            {
                var targetFile = Path.Combine(source, Path.GetFileName(file));
                // Files listed in FilesExcludedInSource are deleted from the destination even when
                // the source still has them.
                if (!File.Exists(targetFile) || (FilesExcludedInSource != null && FilesExcludedInSource.Contains(targetFile)))
                {
                    var deleteFileAction = new FActionDeleteFile(BackupPath, file);
                    deleteFileAction.Execute(MigrationHandler, false);
                }
            }
            foreach (var folder in Directory.GetDirectories(destination))
            {
                var targetFolder = Path.Combine(source, Path.GetFileName(folder));
                DeleteFilesAndFolders(targetFolder, folder);
            }
            if (!Directory.Exists(source))
            {
                var deleteFolderAction = new FActionDeleteDirectory(BackupPath, destination);
                deleteFolderAction.Execute(MigrationHandler, false);
            }
        }
        public override string Type => GetType().ToString();

    }
}
