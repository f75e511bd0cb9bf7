/*
 * Watches one file and raises DataChanged when it is modified, after waiting until the file can be
 * opened for read/write. The constructor builds a FileSystemWatcher only if the file exists at
 * that moment, so a file created later never triggers a reload. Each Changed notification blocks
 * its watcher thread in WaitReady, then raises the event whether or not the file became openable.
 * Clean detaches the handler and disposes the watcher, while Dispose only disposes it.
 */
using System;
using System.Threading;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using System.IO;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.DataReloadStrategies
{
    public class MFileChangedDataReloadStrategy : IMDataReloadStrategy, IDisposable
    {
        #region Private Members

        /// <summary>
        /// Number of open attempts WaitReady makes; with the 500 ms pause after each failure, the
        /// wait is bounded to about ten seconds.
        /// </summary>
        private const int MaxNumberOfAttemps = 20;
        private FileSystemWatcher m_FileWatcher;
        /// <summary>
        /// Exists, Name, FileName and Path are all read from this wrapper.
        /// </summary>
        private ASFileName m_FileName;

        #endregion

        #region Constructor

        public MFileChangedDataReloadStrategy(ASFileName fileName)
        {
            m_FileName = fileName;
            // Setup the watcher.
            if (m_FileName.Exists && m_FileWatcher == null)
            {
                // The directory comes from Name and the filter from FileName, so only events for
                // this single file get through.
                m_FileWatcher = new FileSystemWatcher(Path.GetDirectoryName(fileName.Name), fileName.FileName);
                m_FileWatcher.Changed += new FileSystemEventHandler(m_FileWatcher_Changed);
                // No Changed events are raised until this is set.
                m_FileWatcher.EnableRaisingEvents = true;
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Runs on a watcher thread rather than the constructing thread, once per Changed
        /// notification; one save can produce several notifications, and each runs the full wait
        /// and raises DataChanged again.
        /// </summary>
        private void m_FileWatcher_Changed(object sender, FileSystemEventArgs e)
        {
            EventArgs eventArgs = new EventArgs();

            // Wait till ready (is still called though it does not have to be ready yet?!).
            this.WaitReady(m_FileName.Path, MaxNumberOfAttemps);

            // Reached even after every attempt failed, because WaitReady returns no result and
            // swallows the exceptions it catches.
            this.OnDataChanged(eventArgs);
        }

        /// <summary>
        /// Opens with ReadWrite access and ReadWrite sharing, so a file another process holds
        /// exclusively throws IOException. A success breaks out before the sleep. For example, a
        /// file that is ready on the third try costs two sleeps, about one second.
        /// </summary>
        private void WaitReady(string fileName, int maxNumberOfAttemps = MaxNumberOfAttemps)
        {
            for (int i = 0; i < maxNumberOfAttemps; i++)
            {
                try
                {
                    // Attempt to open the file.
                    using (var _stream = File.Open(fileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite))
                        if (_stream != null)
                        {
                            // If we got this far the file is ready
                            System.Diagnostics.Trace.WriteLine(string.Format("Output file {0} ready.", fileName));
                            break;
                        }
                }
                catch (FileNotFoundException e)
                {
                    // A failed attempt is only traced; the loop goes on to the sleep and the next
                    // try.
                    System.Diagnostics.Trace.WriteLine(string.Format("Output file {0} not yet ready ({1})", fileName, e.Message));
                }
                catch (IOException e)
                {
                    System.Diagnostics.Trace.WriteLine(string.Format("Output file {0} not yet ready ({1})", fileName, e.Message));
                }
                catch (UnauthorizedAccessException e)
                {
                    System.Diagnostics.Trace.WriteLine(string.Format("Output file {0} not yet ready ({1})", fileName, e.Message));
                }
                // Wait a little while and try again.
                Thread.Sleep(500);
            }
        }
        #endregion

        #region IMDataReloadStrategy

        /// <summary>
        /// Handlers run on the watcher's thread.
        /// </summary>
        public event EventHandler DataChanged;

        #endregion

        #region Event Invokers

        protected virtual void OnDataChanged(EventArgs e)
        {
            // No null reference exception (if tests called this handler first which is impossible actually)
            if (DataChanged != null)
                DataChanged(this, e);
        }

        #endregion

        #region IDisposable
        public void Clean()
        {
            // Null when the file was missing at construction, in which case there is nothing to
            // release.
            if (m_FileWatcher != null)
            {
                // Detached before disposal so that no further notification reaches
                // m_FileWatcher_Changed.
                m_FileWatcher.Changed -= m_FileWatcher_Changed;
                m_FileWatcher.Dispose();
            }
        }
        /// <summary>
        /// Unlike Clean, this leaves the Changed handler attached.
        /// </summary>
        public void Dispose()
        {
            if (m_FileWatcher != null)
                m_FileWatcher.Dispose();
        }
        #endregion

    }
}
