using System;
using System.Diagnostics;
using System.IO;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter.GarneRix
{
    /// <summary>
    /// The GarneRix UI launcher (ConsoleHost.exe, beside the program), which hosts the
    /// wrapper's CallUIService on the user's pipe. Close ends only a launcher that this object started.
    /// </summary>
    internal class OpenUIProcess
    {
        internal const string ProcessName = "ConsoleHost";

        private Process m_Process;

        public bool IsRunning()
        {
            return Process.GetProcessesByName(ProcessName).Length > 0;
        }

        public void Initialize()
        {
            m_Process = Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ProcessName + ".exe"));
        }

        public void Close()
        {
            if (m_Process != null && !m_Process.HasExited)
            {
                m_Process.Kill();
            }
            m_Process = null;
        }
    }
}
