// Stand-in for the zip part of the Xceed Zip for .NET library (Xceed.Zip), a commercial library
// that can't be had: a zip archive kept in a disk file, filled through AbstractFolder.CopyFilesTo,
// and QuickZip's listing of an archive with each entry's CRC. The zip work is handed on to
// SharpZipLib. The licence key is only held: the library whose licence it unlocks is not here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ICSharpCode.SharpZipLib.Zip;
using Xceed.FileSystem;

namespace Xceed.Zip
{
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public class ZipEvents : FileSystemEvents
    {
        /// <summary>
        /// Raised for the next disk of a spanned archive; archives here are never spanned.
        /// </summary>
        public event EventHandler<DiskRequiredEventArgs> DiskRequired;
    }

    public class DiskRequiredEventArgs : EventArgs
    {
        public DiskRequiredAction Action { get; set; }
    }

    public enum DiskRequiredAction
    {
        Fail,
        Continue
    }

    public class InvalidDecryptionPasswordException : Exception
    {
        public InvalidDecryptionPasswordException(string message) : base(message)
        {
        }
    }

    /// <summary>
    /// A file inside a zip archive.
    /// </summary>
    public class ZippedFile : AbstractFile
    {
        internal ZippedFile(ZipArchive archive, string entryName) : base(entryName)
        {
            RootFolder = archive;
        }

        public override bool Exists => QuickZip.GetZipContents(RootFolder.FullName, "*").Any(i => i.EntryName == FullName);
    }

    /// <summary>
    /// The zip archive in a disk file; an empty file is an archive with no entries. Files copied
    /// in are written when the copy ends.
    /// </summary>
    public class ZipArchive : AbstractFolder
    {
        private readonly List<KeyValuePair<string, string>> m_Pending = new List<KeyValuePair<string, string>>();

        public ZipArchive(AbstractFile zipFile) : base(zipFile.FullName)
        {
            RootFolder = this;
        }

        public Xceed.Compression.CompressionMethod DefaultCompressionMethod { get; set; } = Xceed.Compression.CompressionMethod.Deflated;
        public string DefaultEncryptionPassword { get; set; } = string.Empty;
        public string DefaultDecryptionPassword { get; set; } = string.Empty;
        public bool AllowSpanning { get; set; }

        public override bool Exists => File.Exists(FullName);

        protected internal override IEnumerable<KeyValuePair<string, string>> ListFiles(bool recursive)
        {
            throw new NotSupportedException("Files are copied out of an archive by extracting them.");
        }

        protected internal override void Receive(AbstractFile source, string relativeName, bool replaceExistingFiles)
        {
            using (File.OpenRead(source.FullName))
            {
            }
            m_Pending.RemoveAll(p => p.Key == relativeName);
            m_Pending.Add(new KeyValuePair<string, string>(relativeName, source.FullName));
        }

        protected internal override void EndReceive()
        {
            if (m_Pending.Count == 0)
                return;

            using (ZipFile zip = new FileInfo(FullName).Length == 0 ? ZipFile.Create(FullName) : new ZipFile(FullName))
            {
                if (!string.IsNullOrEmpty(DefaultEncryptionPassword))
                    zip.Password = DefaultEncryptionPassword;
                zip.BeginUpdate();
                foreach (var file in m_Pending)
                {
                    ZipEntry entry = zip.EntryFactory.MakeFileEntry(file.Value, file.Key, true);
                    entry.CompressionMethod = DefaultCompressionMethod == Xceed.Compression.CompressionMethod.Stored ? ICSharpCode.SharpZipLib.Zip.CompressionMethod.Stored : ICSharpCode.SharpZipLib.Zip.CompressionMethod.Deflated;
                    zip.Add(new StaticDiskDataSource(file.Value), entry);
                }
                zip.CommitUpdate();
            }
            m_Pending.Clear();
        }
    }

    public class QuickZipItem
    {
        internal string EntryName { get; set; }

        /// <summary>
        /// The entry's file name.
        /// </summary>
        public string Name { get; internal set; }

        /// <summary>
        /// The entry's path in the archive, folders separated as on this system.
        /// </summary>
        public string FullName { get; internal set; }

        public int Crc32 { get; internal set; }
    }

    public static class QuickZip
    {
        /// <summary>
        /// The archive's files whose name fits one of the masks ('*' and '?' wildcards).
        /// </summary>
        public static QuickZipItem[] GetZipContents(string zipFileName, params string[] filesToList)
        {
            var masks = filesToList.Select(FileMask.ToRegex).ToList();
            using (var zip = new ZipFile(zipFileName))
            {
                return zip.Cast<ZipEntry>().Where(e => e.IsFile && masks.Any(m => m.IsMatch(Path.GetFileName(e.Name))))
                          .Select(e => new QuickZipItem
                          {
                              EntryName = e.Name,
                              Name = Path.GetFileName(e.Name),
                              FullName = e.Name.Replace('/', Path.DirectorySeparatorChar),
                              Crc32 = unchecked((int)e.Crc)
                          }).ToArray();
            }
        }
    }
}
