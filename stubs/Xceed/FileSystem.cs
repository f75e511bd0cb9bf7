// Stand-in for the file-system part of the Xceed Zip for .NET library (Xceed.FileSystem,
// Xceed.Compression), a commercial library that can't be had: disk files and folders, and the
// copying of a folder's files into another folder or a zip archive (stubs/Xceed/Zip.cs) with its
// progress and exception events. Only the members the suite calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Xceed.Compression
{
    public enum CompressionMethod
    {
        Stored = 0,
        Deflated = 8
    }
}

namespace Xceed.FileSystem
{
    public abstract class FileSystemItem
    {
        protected FileSystemItem(string fullName)
        {
            FullName = fullName;
        }

        public string FullName { get; }

        public string Name => Path.GetFileName(FullName);

        /// <summary>
        /// The folder at the top of the item's file system: the archive for an item in a zip.
        /// </summary>
        public AbstractFolder RootFolder { get; protected set; }

        public abstract bool Exists { get; }
    }

    public abstract class AbstractFile : FileSystemItem
    {
        protected AbstractFile(string fullName) : base(fullName)
        {
        }
    }

    public abstract class AbstractFolder : FileSystemItem
    {
        protected AbstractFolder(string fullName) : base(fullName)
        {
        }

        /// <summary>
        /// Copies this folder's files (with recursive, those of its subfolders too, keeping their
        /// relative folders) into the destination. A filter is a file-name mask, several joined by
        /// '|' ("*.dat|group.nfo"), matched regardless of case; a mask with a folder in it is matched
        /// against the file's full path. Without filters every file is copied. Progress and the failure of an item are raised through events; an item's
        /// failure is retried or skipped as the handler sets its Action, else it is thrown.
        /// </summary>
        public void CopyFilesTo(FileSystemEvents events, object userData, AbstractFolder destinationFolder, bool recursive, bool replaceExistingFiles, object[] filters)
        {
            var masks = (filters ?? new object[0]).OfType<string>()
                .SelectMany(f => f.Split('|')).Where(m => m.Length > 0).ToList();
            var nameMasks = masks.Where(m => m.IndexOfAny(new[] { '/', '\\' }) < 0).Select(FileMask.ToRegex).ToList();
            var pathMasks = masks.Where(m => m.IndexOfAny(new[] { '/', '\\' }) >= 0).Select(m => FileMask.ToRegex(Path.GetFullPath(m))).ToList();
            var files = ListFiles(recursive).Where(f => masks.Count == 0 || nameMasks.Any(m => m.IsMatch(Path.GetFileName(f.Key))) || pathMasks.Any(m => m.IsMatch(f.Value))).ToList();

            for (int i = 0; i < files.Count; i++)
            {
                var item = new DiskFile(files[i].Value);
                while (true)
                {
                    try
                    {
                        destinationFolder.Receive(item, files[i].Key, replaceExistingFiles);
                        break;
                    }
                    catch (Exception ex)
                    {
                        var action = events?.OnItemException(this, new ItemExceptionEventArgs(item, ex, userData)) ?? ItemExceptionAction.Abort;
                        if (action == ItemExceptionAction.Ignore)
                            break;
                        if (action != ItemExceptionAction.Retry)
                            throw;
                    }
                }
                events?.OnItemProgression(this, new ItemProgressionEventArgs(item, (i + 1) * 100 / files.Count, userData));
            }
            destinationFolder.EndReceive();
        }

        /// <summary>
        /// The folder's files: relative name (with '/' between folders) to full path.
        /// </summary>
        protected internal abstract IEnumerable<KeyValuePair<string, string>> ListFiles(bool recursive);

        protected internal abstract void Receive(AbstractFile source, string relativeName, bool replaceExistingFiles);

        protected internal virtual void EndReceive()
        {
        }
    }

    internal static class FileMask
    {
        /// <summary>
        /// A file-name mask with '*' and '?' wildcards, matched regardless of case.
        /// </summary>
        public static Regex ToRegex(string mask)
        {
            return new Regex("^" + Regex.Escape(mask).Replace("\\*", ".*").Replace("\\?", ".") + "$", RegexOptions.IgnoreCase);
        }
    }

    public class DiskFile : AbstractFile
    {
        public DiskFile(string fullName) : base(fullName)
        {
        }

        public override bool Exists => File.Exists(FullName);

        public void Create()
        {
            File.Create(FullName).Dispose();
        }

        public void Delete()
        {
            File.Delete(FullName);
        }

        public void CopyTo(AbstractFile destination, bool replaceExistingFiles)
        {
            File.Copy(FullName, destination.FullName, replaceExistingFiles);
        }
    }

    public class DiskFolder : AbstractFolder
    {
        public DiskFolder(string fullName) : base(fullName)
        {
            RootFolder = this;
        }

        public override bool Exists => Directory.Exists(FullName);

        protected internal override IEnumerable<KeyValuePair<string, string>> ListFiles(bool recursive)
        {
            string root = Path.GetFullPath(FullName).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Directory.GetFiles(root, "*", recursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly)
                .OrderBy(f => f, StringComparer.Ordinal)
                .Select(f => new KeyValuePair<string, string>(f.Substring(root.Length).Replace(Path.DirectorySeparatorChar, '/'), f));
        }

        protected internal override void Receive(AbstractFile source, string relativeName, bool replaceExistingFiles)
        {
            string target = Path.Combine(FullName, relativeName.Replace('/', Path.DirectorySeparatorChar));
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            File.Copy(source.FullName, target, replaceExistingFiles);
        }
    }

    public class FileSystemEvents
    {
        public event EventHandler<ItemProgressionEventArgs> ItemProgression;
        public event EventHandler<ItemExceptionEventArgs> ItemException;

        internal void OnItemProgression(object sender, ItemProgressionEventArgs e)
        {
            ItemProgression?.Invoke(sender, e);
        }

        internal ItemExceptionAction OnItemException(object sender, ItemExceptionEventArgs e)
        {
            ItemException?.Invoke(sender, e);
            return e.Action;
        }
    }

    public class ItemProgressionEventArgs : EventArgs
    {
        internal ItemProgressionEventArgs(FileSystemItem currentItem, int percent, object userData)
        {
            CurrentItem = currentItem;
            AllItems = new ProgressionInfo { Percent = percent };
            UserData = userData;
        }

        public FileSystemItem CurrentItem { get; }
        public ProgressionInfo AllItems { get; }
        public object UserData { get; }
    }

    public class ProgressionInfo
    {
        public int Percent { get; internal set; }
    }

    public class ItemExceptionEventArgs : EventArgs
    {
        internal ItemExceptionEventArgs(FileSystemItem currentItem, Exception exception, object userData)
        {
            CurrentItem = currentItem;
            Exception = exception;
            UserData = userData;
        }

        public FileSystemItem CurrentItem { get; }
        public Exception Exception { get; }
        public object UserData { get; }
        public ItemExceptionAction Action { get; set; } = ItemExceptionAction.Abort;
    }

    public enum ItemExceptionAction
    {
        Abort,
        Retry,
        Ignore
    }
}
