using System;
using System.IO;

namespace SelnoTix.Utility.ASIoUtility
{
    /// <summary>
    /// A file or directory name on the local file system. Callers build names with Windows
    /// backslashes; they are turned into this system's separator, so the same text names the same
    /// place on either system. Name and Path both give the whole name.
    /// </summary>
    public abstract class ASPath
    {
        private readonly string m_Path;

        protected ASPath(string path)
        {
            m_Path = path == null ? null : path.Replace('\\', System.IO.Path.DirectorySeparatorChar);
        }

        public string Path
        {
            get { return m_Path; }
        }

        public string Name
        {
            get { return m_Path; }
        }

        public abstract bool Exists { get; }

        /// <summary>
        /// True when the name is not empty and holds no character the file system refuses.
        /// </summary>
        public virtual bool IsWellFormed
        {
            get { return !string.IsNullOrWhiteSpace(m_Path) && m_Path.IndexOfAny(System.IO.Path.GetInvalidPathChars()) < 0; }
        }

        public override string ToString()
        {
            return m_Path;
        }
    }
}
