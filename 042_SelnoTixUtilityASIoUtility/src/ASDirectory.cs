using System;
using System.IO;

namespace SelnoTix.Utility.ASIoUtility
{
    public class ASDirectory : ASPath
    {
        public ASDirectory(string path)
            : base(path)
        {
        }

        /// <summary>
        /// An absolute file URI gives its local path; a relative one is taken as written.
        /// </summary>
        public ASDirectory(ASUri uri)
            : base(uri.IsAbsoluteUri ? uri.LocalPath : uri.OriginalString)
        {
        }

        public ASDirectory(ASDirectory directory)
            : base(directory.Path)
        {
        }

        /// <summary>
        /// The subfolder name of parent; with create, the folder is made if it is missing.
        /// </summary>
        public ASDirectory(string parent, string name, bool create = false)
            : base(System.IO.Path.Combine(parent, name))
        {
            if (create && !Exists)
            {
                Create(false);
            }
        }

        public ASDirectory(ASDirectory parent, string name, bool create = false)
            : this(parent.Path, name, create)
        {
        }

        public override bool Exists
        {
            get { return Directory.Exists(Path); }
        }

        /// <summary>
        /// True when the folder exists and its entries can be listed; false when it is missing,
        /// on an unreachable share or not readable.
        /// </summary>
        public bool IsAvailable
        {
            get
            {
                if (!IsWellFormed || !Exists)
                {
                    return false;
                }

                try
                {
                    Directory.EnumerateFileSystemEntries(Path).GetEnumerator().MoveNext();
                    return true;
                }
                catch (IOException)
                {
                    return false;
                }
                catch (UnauthorizedAccessException)
                {
                    return false;
                }
            }
        }

        public DirectoryInfo DirectoryInfo
        {
            get { return new DirectoryInfo(Path); }
        }

        /// <summary>
        /// Makes the folder and any missing parents. An existing folder is an error only when
        /// failIfExists is set.
        /// </summary>
        public void Create(bool failIfExists)
        {
            if (failIfExists && Exists)
            {
                throw new IOException("The directory " + Path + " already exists.");
            }

            Directory.CreateDirectory(Path);
        }

        /// <summary>
        /// The subfolder name of directory, not created; dir + "a" + "b" names dir\a\b.
        /// </summary>
        public static ASDirectory operator +(ASDirectory directory, string name)
        {
            return new ASDirectory(directory, name, false);
        }

        public static explicit operator ASDirectory(string path)
        {
            return new ASDirectory(path);
        }
    }
}
