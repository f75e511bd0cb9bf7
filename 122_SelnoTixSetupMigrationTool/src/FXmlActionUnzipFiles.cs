/*
 * Extracts zip archives matched by a file pattern and copies their contents to the target folder.
 * Each archive is extracted with SharpZipLib into its own temporary folder, after a CRC test of
 * the whole archive when that is enabled. CopyFiles then copies the extracted files to
 * ToDirectory, and the temporary folder is deleted even when a step fails. An entry whose path
 * resolves outside the temporary folder stops the extraction.
 */
using System;
using System.IO;
using System.Xml;
using ICSharpCode.SharpZipLib.Core;
using ICSharpCode.SharpZipLib.Zip;

namespace SelnoTix.Setup.MigrationTool
{
    public class FXmlActionUnzipFiles : FXmlActionFiles
    {
        private bool m_DoCRCCheck;
        private string m_Password;

        public FXmlActionUnzipFiles(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(FileAction.Copy, parent, loader, actionParms, defaultValues, true, true, isDefaultAction)
        {
            m_DoCRCCheck = GetParameterBool("CRCCheck", false, true);
            m_Password = GetParameterString("Password", false, null);
        }

        protected override void ExecuteAction()
        {
            // The file name part of FromFilename is used as a search pattern in its folder, e.g.
            // "C:\In\*.zip" processes every .zip file in C:\In, in the order returned.
            string[] files = Directory.GetFiles(Path.GetDirectoryName(FromFilename), (Path.GetFileName(FromFilename)));
            for (int x = 0; x < files.Length; x++)
            {
                unzipFile(files[x]);
            }
        }

        private void unzipFile(string zipFile)
        {
            // A new GUID name for each archive keeps the files of different archives and runs
            // apart.
            string tempDirectory = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            try
            {
                Directory.CreateDirectory(tempDirectory);
                extractZipFile(zipFile, m_Password, tempDirectory, m_DoCRCCheck);
                CopyFiles(Path.Combine(tempDirectory, "*.*"), ToDirectory, "");
            }
            finally
            {
                // Runs after success or failure, so the extracted files are removed in either
                // case.
                deleteDirectory(tempDirectory);
            }
        }

        /// <summary>
        /// Deletes files first, then subfolders recursively, then the folder itself, because
        /// Directory.Delete without the recursive flag only removes an empty folder.
        /// </summary>
        private void deleteDirectory(string directory)
        {
            foreach (string file in Directory.GetFiles(directory))
            {
                File.Delete(file);
            }
            foreach (string subDirectory in Directory.GetDirectories(directory))
            {
                deleteDirectory(subDirectory);
            }
            Directory.Delete(directory);
        }

        private void extractZipFile(string archiveFilename, string password, string outFolder, bool crcTest)
        {


            ZipFile zf = null;
            // Full path with exactly one trailing separator, so the prefix test below cannot
            // accept a sibling folder: with outRoot "C:\T\ab\", the path "C:\T\abc\f" is rejected.
            string outRoot = Path.GetFullPath(outFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            try
            {
                zf = new ZipFile(File.OpenRead(archiveFilename));
                if (!String.IsNullOrEmpty(password))
                {
                    zf.Password = password;          // AES encrypted entries are handled automatically
                }
                // TestArchive reads every entry before anything is written, so a damaged archive
                // leaves no partly extracted files.
                if (crcTest && !zf.TestArchive(true))
                {
                    throw new Exception(String.Format("CRC check on '{0}' failed.", archiveFilename));
                }
                foreach (ZipEntry zipEntry in zf)
                {
                    if (!zipEntry.IsFile)
                    {
                        continue;
                        // Ignore directories
                    }
                    String entryFileName = zipEntry.Name;
                    // Combining and normalising resolves ".." parts, so an entry named "..\x.txt"
                    // ends up outside outRoot and is refused.
                    String fullZipToPath = Path.GetFullPath(Path.Combine(outFolder, entryFileName));
                    if (!fullZipToPath.StartsWith(outRoot, StringComparison.OrdinalIgnoreCase))
                    {
                        throw new Exception(String.Format("Entry '{0}' in '{1}' points outside the extraction folder.", entryFileName, archiveFilename));
                    }
                    byte[] buffer = new byte[4096];     // 4K is optimum
                    Stream zipStream = zf.GetInputStream(zipEntry);

                    string directoryName = Path.GetDirectoryName(fullZipToPath);
                    // Folders are created from the paths of file entries, since directory entries
                    // are skipped above.
                    if (directoryName.Length > 0)
                        Directory.CreateDirectory(directoryName);

                    // Unzip file in buffered chunks. This is just as fast as unpacking to a buffer the full size
                    // of the file, but does not waste memory.
                    // The "using" will close the stream even if an exception occurs.
                    using (FileStream streamWriter = File.Create(fullZipToPath))
                    {
                        StreamUtils.Copy(zipStream, streamWriter, buffer);
                    }
                    // Keeps the entry's stored modification time on the extracted file.
                    File.SetLastWriteTime(fullZipToPath, zipEntry.DateTime);
                }


            }
            finally
            {
                if (zf != null)
                {
                    zf.IsStreamOwner = true; // Makes close also shut the underlying stream
                    zf.Close(); // Ensure we release resources
                }
            }
        }


        public override string Type => GetType().ToString();
    }
}
