using System;
using System.IO;
using System.Threading;
using SelnoTix.Utility.ASErrorHandling;
using Microsoft.Extensions.Configuration;

namespace SelnoTix.Business.Configuration.Providers
{
    /// <summary>
    /// File source that reloads on a timer instead of a file watcher. Every reload, including one
    /// that fails, releases the first Load.
    /// </summary>
    public abstract class PeriodicFileConfigurationProvider : ConfigurationProvider, IDisposable
    {
        private static readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(PeriodicFileConfigurationProvider));

        protected readonly string filePath;

        protected readonly TimeSpan reloadInterval;

        /// <summary>
        /// Starts unsignalled so that Load blocks until the first timer callback completes.
        /// </summary>
        private readonly AutoResetEvent gate = new AutoResetEvent(false);

        private readonly Timer reloadTimer;

        protected PeriodicFileConfigurationProvider(string filePath, TimeSpan reloadInterval)
        {
            this.filePath = filePath ?? throw new ArgumentNullException(nameof(filePath));
            this.reloadInterval = reloadInterval;

            // Created disabled, with due time and period both at -1. Loading starts only when Load
            // arms it.
            reloadTimer = new Timer(TriggeredReload, null, -1, -1);
        }

        /// <summary>
        /// If the file is missing or cannot be read, Load still returns after the first attempt,
        /// with no data.
        /// </summary>
        public override void Load()
        {
            // Immediately trigger a load but after that wait for the defined reload interval to pass
            // Else we immediately trigger 2 reloads.
            gate.Reset();
            reloadTimer.Change(TimeSpan.Zero, reloadInterval);
            // Hard wait for loading the data: GET has to be available directly
            gate.WaitOne();
        }

        /// <summary>
        /// Runs on a thread-pool thread every reloadInterval. An error keeps the previous data and
        /// logs a warning.
        /// </summary>
        private void TriggeredReload(object state)
        {
            try
            {
                if (!File.Exists(filePath))
                {
                    log.Warning($"Config file not available: '{filePath}'");
                    return;
                }
                
                // Read-only with FileShare.ReadWrite, so a file that another process is writing
                // can still be read.
                using (var stream = OpenStream(filePath))
                {
                    ReadData(stream);
                    // Fires the reload token only after ReadData succeeds.
                    OnReload();
                }
            }
            catch (Exception ex)
            {
                log.Warning($"Error during load of '{filePath}': {ex}");
            }
            finally
            {
                // Release to let the waiting method Load() continue
                gate.Set();
            }
        }

        protected abstract void ReadData(Stream stream);

        private static Stream OpenStream(string filePath) =>
            new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite,
                1/*FileStream doesn't fully utilize the buffer size specified and the minimum is 1 not 0*/,
                FileOptions.SequentialScan);

        public void Dispose()
        {
            if (reloadTimer != null)
            {
                using (var timerDisposed = new ManualResetEvent(false))
                {
                    if (reloadTimer.Dispose(timerDisposed))
                        timerDisposed.WaitOne();
                }
            }
            gate?.Dispose();
        }
    }
}
