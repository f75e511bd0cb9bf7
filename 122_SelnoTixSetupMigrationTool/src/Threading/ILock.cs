using System;

namespace SelnoTix.Setup.MigrationTool.Threading
{
    /// <summary>
    /// Create a lock to syncrhonize the threads
    /// </summary>
    public interface ILock : IDisposable
    {
        /// <summary>
        /// The lock named being used
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Block the thread until the lock is released
        /// </summary>
        /// <param name="millisecondsTimeout">The timeout to wait until the lock is acquired</param>
        void WaitOne(int millisecondsTimeout);
    }
}
