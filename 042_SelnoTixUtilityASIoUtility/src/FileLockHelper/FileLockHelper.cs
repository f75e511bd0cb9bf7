using System;
using System.IO;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace SelnoTix.Utility.ASIoUtility.FileLockHelper
{
    /// <summary>
    /// Reads and writes shared files that other users or programs may hold open. Each call tries to
    /// open the file, and while another holder keeps it locked it retries until the timeout. A
    /// missing file is not locked.
    /// </summary>
    public class FileLockHelper : IFileLockHelper
    {
        /// <summary>
        /// How long WaitForFileLockAndRead and WaitForFileLockAndWrite wait for a lock to go.
        /// </summary>
        private const int DefaultTimeoutMilliseconds = 5000;

        private const int RetryMilliseconds = 50;

        public FileLockResult AwaitFileReadUnlocked(string filePath, int timeoutMilliseconds)
        {
            return Await(filePath, timeoutMilliseconds, FileAccess.Read, FileShare.Read, "read");
        }

        public FileLockResult AwaitFileWriteUnlocked(string filePath, int timeoutMilliseconds)
        {
            return Await(filePath, timeoutMilliseconds, FileAccess.ReadWrite, FileShare.None, "written");
        }

        /// <summary>
        /// Null when the file stayed locked for the whole timeout.
        /// </summary>
        public XDocument WaitForFileLockAndRead(string filePath)
        {
            using (FileStream stream = Open(filePath, FileMode.Open, FileAccess.Read, FileShare.Read, DefaultTimeoutMilliseconds))
            {
                return stream == null ? null : XDocument.Load(stream);
            }
        }

        public bool WaitForFileLockAndWrite(string filePath, XDocument document)
        {
            using (FileStream stream = Open(filePath, FileMode.Create, FileAccess.Write, FileShare.None, DefaultTimeoutMilliseconds))
            {
                if (stream == null)
                {
                    return false;
                }

                document.Save(stream);
                return true;
            }
        }

        public bool WaitForFileLockAndWrite(string filePath, string textToWrite)
        {
            using (FileStream stream = Open(filePath, FileMode.Create, FileAccess.Write, FileShare.None, DefaultTimeoutMilliseconds))
            {
                if (stream == null)
                {
                    return false;
                }

                byte[] bytes = new UTF8Encoding(false).GetBytes(textToWrite);
                stream.Write(bytes, 0, bytes.Length);
                return true;
            }
        }

        private FileLockResult Await(string filePath, int timeoutMilliseconds, FileAccess access, FileShare share, string action)
        {
            FileLockResult result = new FileLockResult();

            if (!File.Exists(filePath))
            {
                return result;
            }

            using (FileStream stream = Open(filePath, FileMode.Open, access, share, timeoutMilliseconds))
            {
                if (stream == null)
                {
                    result.FileLockStatus = EFileLockStatus.Locked;
                    result.Message = string.Format("The file {0} is in use by another user or program and could not be {1} within {2} ms.", filePath, action, timeoutMilliseconds);
                }
            }

            return result;
        }

        /// <summary>
        /// Opens the file, retrying while it is locked; null when the timeout ran out first.
        /// Errors other than a lock (a missing folder or file to read, no access) are thrown.
        /// </summary>
        private static FileStream Open(string filePath, FileMode mode, FileAccess access, FileShare share, int timeoutMilliseconds)
        {
            DateTime until = DateTime.UtcNow.AddMilliseconds(timeoutMilliseconds);

            while (true)
            {
                try
                {
                    return new FileStream(filePath, mode, access, share);
                }
                catch (IOException ex) when (!(ex is FileNotFoundException || ex is DirectoryNotFoundException || ex is PathTooLongException))
                {
                    if (DateTime.UtcNow >= until)
                    {
                        return null;
                    }

                    Thread.Sleep(RetryMilliseconds);
                }
            }
        }
    }
}
