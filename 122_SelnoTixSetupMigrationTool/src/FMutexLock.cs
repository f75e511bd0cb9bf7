/*
 * A named ILock backed by a system-wide Mutex, so processes that use the same name shut each other
 * out. WaitOne opens or creates the mutex and keeps it only if it is acquired within the timeout.
 * Otherwise it closes the mutex and throws. Dispose releases and closes a held mutex, after which
 * WaitOne can acquire it again.
 */
using System;
using SelnoTix.Setup.MigrationTool.Threading;
using System.Threading;

namespace SelnoTix.Setup.MigrationTool
{
    public class FMutexLock : ILock, IDisposable
    {
        Mutex m_lock;
        string m_name;

        public FMutexLock(string name)
        {
            m_name = name;
        }

        public void WaitOne(int millisecondsTimeout)
        {
            // If this instance already holds the mutex, the call returns at once without waiting
            // again.
            if (m_lock != null)
                return;
            bool timeOutReturned = false;
            Mutex nLock = new Mutex(false, m_name);
            try
            {
                if (nLock.WaitOne(millisecondsTimeout))
                {
                    m_lock = nLock;
                    return;
                }
                else
                {
                    timeOutReturned = true;
                }
            }
            catch (Exception ex)
            {
                // AbandonedMutexException means the wait got a mutex whose last owner ended
                // without releasing it. It is released here before closing, and the error is still
                // thrown.
                if (ex is AbandonedMutexException)
                    nLock.ReleaseMutex();
                nLock.Close();
                throw new Exception(string.Format("Error while trying to obtain MutexLock '{0}': {1}", m_name, ex.Message));
            }
            if (timeOutReturned)
            {
                nLock.Close();
                throw new Exception(string.Format("MutexLock '{0}' is locked to another proces.", m_name));
            }
        }

        public string Name 
        { 
            get
            {
                return m_name;
            }
        }

        #region IDisposable implementation
        public void Dispose()
        {
            if (m_lock != null)
            {
                // The release only works on the thread that acquired the mutex, so Dispose must
                // run on that thread.
                m_lock.ReleaseMutex();
                m_lock.Close();
                m_lock = null;
            }
        }
        #endregion
    }
}
