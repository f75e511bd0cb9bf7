/*
 * Raises NewDmiData whenever a file matching d*.dmi is created, written or renamed anywhere under
 * the METDataParentPath tree. One instance is built lazily by Instance with double-checked locking
 * on a volatile field. Subscribers get the listener as sender and null arguments, so they must
 * fetch the new data themselves. Events come from FileSystemWatcher threads, not the UI thread,
 * and a single save can raise several of them.
 */
using System;
using System.IO;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Legacy;

namespace FlightPlanningSystem.ViewModel
{
    public sealed class ExternalEventListener : IDisposable
    {
        private static volatile ExternalEventListener INSTANCE;
        private static readonly object SyncRoot = new Object();

        private FileSystemWatcher m_watcher;
        private IDomainSettings m_Settings;

        public event EventHandler NewDmiData;

        // Singleton
        private ExternalEventListener()
        {
            m_Settings = EApplicationAccessor.GenericInstance.ApplicationSettings;
            // FileSystemWatcher throws ArgumentException for a missing directory; INSTANCE then
            // stays null, so the next Instance access tries again.
            m_watcher = new FileSystemWatcher(m_Settings.METDataParentPath.ToString());
            m_watcher.IncludeSubdirectories = true;
            m_watcher.Filter = "d*.dmi";
            m_watcher.NotifyFilter = NotifyFilters.LastWrite | NotifyFilters.CreationTime | NotifyFilters.FileName;
            m_watcher.Changed += new FileSystemEventHandler(DmiFileChanged);
            m_watcher.Created += new FileSystemEventHandler(DmiFileChanged);
            m_watcher.Renamed += new RenamedEventHandler(DmiFileChanged);
            m_watcher.EnableRaisingEvents = true;
        }

        public static ExternalEventListener Instance
        {
            get
            {
                if (INSTANCE == null)
                {
                    lock (SyncRoot)
                    {
                        if (INSTANCE == null)
                        {
                            INSTANCE = new ExternalEventListener();
                        }
                    }
                }

                return INSTANCE;
            }
        }

        private void DmiFileChanged(object sender, FileSystemEventArgs e)
        {
            // Copying to a local keeps an unsubscribe between the check and the call from leaving
            // a null delegate.
            EventHandler handler = NewDmiData;
            if (handler != null)
            {
                handler.Invoke(this, null);
            }
        }

        public void Dispose()
        {
            m_watcher?.Dispose();
        }
    }
}
