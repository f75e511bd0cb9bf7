/*
 * Cross-process lock held as an open handle on an existing file: Exclusive opens it with no
 * sharing, and Read lets other readers open it too. WaitOne retries until the file can be opened
 * or the timeout passes, and Dispose closes the handle, which releases the lock.
 */
using System;
using System.IO;
using System.Threading;

namespace SelnoTix.Setup.MigrationTool.Threading
{
    public class ASFileLock : ILock, IDisposable
    {
        public enum LockType
        {
            Read,
            Exclusive
        }

        private string m_filename;
        private FileStream m_lock;
        private LockType m_lockType ;

        #region ASFileLock()

        /// <summary>
        /// Create a Lockclass with all releveted paramters.
        /// </summary>
        public ASFileLock(string filename, LockType lockType = LockType.Exclusive)
        {
            m_filename = filename;
            m_lockType = lockType;

        }
        
        #endregion

        #region  WaitOne()

        /// <summary>
        ///  Waits for this instance to receive a signal.
        ///  https://msdn.microsoft.com/en-us/library/ct55c2at.aspx
        /// </summary>
        /// <param name="millisecondsTimeout"></param>
        public void WaitOne(int millisecondsTimeout)
        {
            //temp file for lock needs to exists or the filestream open call creates an error. 
            if (!File.Exists(m_filename))
            {
                throw new Exception(String.Format("File '{0}' used for file locking is not found.", m_filename));
            }
            var start =  DateTime.Now;
            // A timeout of 0 waits without limit. Otherwise attempts are 100 ms apart: with 250,
            // tries happen at about 0, 100 and 200 ms, and the exception below follows once more
            // than 250 ms have passed.
            while (millisecondsTimeout == 0 || DateTime.Now.Subtract(start).TotalMilliseconds <= millisecondsTimeout)
            {
                try
                {
                    // Both types open the file read-only and differ only in share mode: an
                    // exclusive holder blocks every other open, and a read holder blocks writers
                    // and exclusive requests.
                    m_lock = File.Open(m_filename, FileMode.Open, FileAccess.Read, m_lockType == LockType.Exclusive ? FileShare.None : FileShare.Read);
                }

                catch (IOException)
                {
                    // An IOException, such as a sharing violation while another process holds the
                    // file, means retry; any other error is wrapped and thrown at once.
                    Thread.Sleep(100);
                    continue;
                }
                catch (Exception ex)
                {
                    throw new Exception( String.Format("An error occurred while trying to obtain filelock on file '{0}':{1}", m_filename, ex.Message), ex);
                }
                return;
            }

            throw new Exception(String.Format("FileLock on file '{0}' is not possible. The file is locked to another porcess.", m_filename));
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Name of the lock item
        /// </summary>
        public string Name
        {
            get
            {
                return m_filename;
            }
        }

        /// <summary>
        /// Cleanup.
        /// </summary>
        public void Dispose()
        {
            // A second call, or a call made before WaitOne succeeded, does nothing.
            if (m_lock != null)
            {
                m_lock.Close();
                m_lock = null;
            }
        }

        #endregion
    }
}
