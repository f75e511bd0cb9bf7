/*
 * Holds the named locks taken during a run, keyed by name so each name is held at most once.
 * WaitOneAndAdd waits for the lock and records it only after the wait succeeds. Unlock releases a
 * single lock, and Dispose releases every lock still recorded.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Setup.MigrationTool.Threading;

namespace SelnoTix.Setup.MigrationTool
{
    public class FLockCollection : IDisposable
    {
        Dictionary<string, ILock> m_locks;

        int m_defaultTimeout;

        public FLockCollection()
        {
            m_locks = new Dictionary<string, ILock>();
            // The wait timeout is in milliseconds, so 60000 means 60 seconds.
            m_defaultTimeout = 60000;
        }

        public void WaitOneAndAdd(ILock lockObject)
        {
            ILock existLock;
            // If the name is already held, the call returns at once, so a second lock object with
            // the same name is neither waited on nor stored.
            if (m_locks.TryGetValue(lockObject.Name, out existLock))
            {
                return;
            }
            try
            {
                lockObject.WaitOne(m_defaultTimeout);
                m_locks.Add(lockObject.Name, lockObject);
            }
            catch (Exception ex)
            {
                // The message of a timeout or failure from WaitOne is kept inside the new message.
                // The lock is not added.
                throw new Exception(string.Format("Error while trying to obtain lock '{0}': {1}", lockObject.Name, ex.Message));
            }
        }

        public void Unlock(string name)
        {
            ILock existLock;
            if (!m_locks.TryGetValue(name, out existLock))
            {
                return;
            }
            m_locks.Remove(name);
            existLock.Dispose();
        }

        public void Dispose()
        {
            foreach (var lockPair in m_locks)
            {
                lockPair.Value.Dispose();
            }
        }
    }
}
