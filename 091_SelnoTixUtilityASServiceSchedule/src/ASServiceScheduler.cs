/*
 * Runs an external program over and over as a Windows service, with a pause between runs. The
 * constructor prepares one Process for the program. OnStart clears leftover stop files and calls
 * ScheduleService, which reads the pause from appSettings, builds a new disabled timer and starts
 * the process. When the process exits, Process_Exited enables the timer, and its tick disposes
 * that timer and calls ScheduleService again, so each run is followed by one pause. OnStop asks
 * the program to end through a stop file, then sets _stopped so that neither handler starts or
 * enables anything more.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Timers;
using System.ServiceProcess;
using System.Security;
using System.Configuration;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utility.ASServiceScheduler
{
    public partial class ASServiceScheduler : ServiceBase
    {
        /// <summary>
        /// Replaced on every cycle: ScheduleService creates a fresh instance and Timer_Tick
        /// disposes the old one. It is null until OnStart has run.
        /// </summary>
        private System.Timers.Timer _timer;
        private string _exeFileName;
        private string _stopFileName;
        private string _stoppedFileName;
        /// <summary>
        /// OnStop, Timer_Tick and Process_Exited run on different threads, so they read and change
        /// the stop flag and the timer only while holding this lock.
        /// </summary>
        private readonly object _stateLock = new object();
        private bool _stopped;
        /// <summary>
        /// One Process object is reused for every run. It stays null with the parameterless
        /// constructor, so ScheduleService then starts nothing.
        /// </summary>
        private Process _process;
        private string _serviceName = "ASServiceScheduler";
        private ASEventLog m_log;

        public ASServiceScheduler() 
        {
            // Leaves the program path unset, so no process is prepared.
            InitializeComponent(_serviceName);
        }

        public ASServiceScheduler(string serviceName, string exefilename, 
            string stopfilename = null) 
        {
            // Set before any logging, because the EventLog property names its log after this
            // value.
            _serviceName = serviceName;
            _exeFileName = exefilename;
            _stopFileName = stopfilename;

            if (_exeFileName != null && File.Exists(_exeFileName))
            {
                _process = new Process();
                _process.StartInfo.FileName = _exeFileName;
                if (!string.IsNullOrEmpty(_stopFileName))
                {
                    // Every "." in the file name becomes "_stopped."; folder names are kept.
                    // For example, "C:\run\job.stop" gives "C:\run\job_stopped.stop". The helper
                    // is expected to create this file once it has stopped.
                    _stoppedFileName = Path.Combine(
                        Path.GetDirectoryName(_stopFileName) ?? string.Empty,
                        Path.GetFileName(_stopFileName).Replace(".", 
                        "_stopped."));
                    // The program receives the stop file path as one argument, for example
                    // StopFileName="C:\run\job.stop".
                    _process.StartInfo.Arguments = string.Format(
                        "StopFileName=\"{0}\"", _stopFileName);
                }
                // Without this the Exited event is not raised, and the timer would never be armed
                // for the next run.
                _process.EnableRaisingEvents = true;
                _process.Exited += Process_Exited;

                InitializeComponent(serviceName);
            }
            else
            {
                if (_exeFileName == null)
                {
                    // Gives the error message something to show in place of a missing name.
                    _exeFileName = "Exefilename null";
                }
                string message = string.Format("File exist not! {0}", 
                    _exeFileName);
                this.EventLog.Error(message);
                // Construction fails, so a missing program prevents the service object from being
                // created at all.
                throw new ApplicationException(
                    string.Format("ASServiceSchedulerAppException - {0}", message));
            }
        }

        protected override void OnStart(string[] args)
        {
            lock (_stateLock)
            {
                // Cleared first, so a start after an earlier OnStop lets the handlers work again.
                _stopped = false;
            }
            if (!string.IsNullOrEmpty(_stopFileName))
            {
                
                // A leftover stopped file would end the wait in OnStop before the new run has
                // stopped. A failed delete is only logged, and the start goes on.
                try
                {
                    if (File.Exists(_stopFileName))
                    {
                        File.Delete(_stopFileName);
                        this.EventLog.DebugFormat(
                            "Remove stopfile of {0} - name= {1}", 
                            _serviceName, _stopFileName);
                    }
                    if (File.Exists(_stoppedFileName))
                    {
                        File.Delete(_stoppedFileName);
                        this.EventLog.DebugFormat(
                            "Remove stoppedfile of {0} - name= {1}", 
                            _serviceName, _stoppedFileName);
                    }
                }
                catch (Exception ex)
                {
                    string info = "Error deleting stopfile of " + 
                        _serviceName + " - name= " + _stopFileName + 
                        " - Error= " + ex.Message;
                    this.EventLog.Error(info);
                    ASLogManager.Instance.GetLogger(this.GetType())
                        .CriticalError(info, ex);
                }
            }

            ScheduleService();
        }

        protected override void OnStop()
        {
            // Only acts once OnStart has built a timer; before that nothing has been started.
            if (_timer != null)
            {
                if (!string.IsNullOrEmpty(_stopFileName))
                {
                    // Create stop file and wait for process stopped
                    try
                    {
                        StringBuilder sb = new StringBuilder();
                        sb.AppendLine(string.Format("Stop {0}", _serviceName));
                        File.WriteAllText(_stopFileName, sb.ToString());
                        this.EventLog.DebugFormat(
                            "Create stopfile of {0} - name= {1}", _serviceName, 
                            _stopFileName);
                        // Polls with no pause and no time limit until the stopped file appears, so
                        // OnStop does not return before that.
                        bool fileNotExist = true;
                        while (fileNotExist)
                        {
                            fileNotExist = !File.Exists(_stoppedFileName);
                        }
                    }
                    catch( Exception ex)
                    {
                        string info = "Error about create stopfile of " + 
                            _serviceName + " - name= " + _stopFileName + 
                            " - Error= " + ex.Message;
                        this.EventLog.ErrorFormat(info);
                        ASLogManager.Instance.GetLogger(this.GetType())
                            .CriticalError(info, ex);

                    }
                }
                // Set only now: until the helper has confirmed the stop, it must still be
                // started again to see the stop file.
                lock (_stateLock)
                {
                    _stopped = true;
                    // Process_Exited checks _stopped under the same lock, so an exit after this
                    // point can no longer re-enable the timer.
                    _timer.Enabled = false;
                }
            }
        }

        public SecureString convertToSecureString(string strPassword)
        {
            var secureStr = new SecureString();
            // An empty string yields an empty SecureString, and a null argument fails here with a
            // NullReferenceException.
            if (strPassword.Length > 0)
            {
                foreach (var c in strPassword.ToCharArray())
                    secureStr.AppendChar(c);
            }
            return secureStr;
        }

        private void ScheduleService()
        {
            try
            {
                // Re-read on every cycle, so a changed IntervalSeconds takes effect at the next
                // run without a service restart.
                ConfigurationManager.RefreshSection("appSettings");
                // A missing setting converts to 0, and text that is not a number throws. Either
                // way the catch below logs the error and rethrows.
                int intervalSec = Convert.ToInt32(
                    ConfigurationManager.AppSettings["IntervalSeconds"]);
                this.EventLog.Debug($"Get IntervalSeconds: {intervalSec}");

                _timer = new Timer();
                // Seconds become milliseconds, so 30 gives 30000. A value of 0 is rejected by
                // Timer and ends in the catch.
                _timer.Interval = intervalSec * 1000;
                _timer.Elapsed += new ElapsedEventHandler(this.Timer_Tick);
                // The timer stays off while the program runs and Process_Exited turns it on, so
                // each pause counts from the end of a run.
                _timer.Enabled = false;

                if (_process != null)
                {
                    // When reached from Timer_Tick this runs under _stateLock, so Process_Exited
                    // waits until the new timer is in place.
                    _process.Start();
                }
            }
            catch (Exception ex)
            {
                string message = "Not start process! " + ex.Message;
                EventLog.Error(message);
                ASLogManager.Instance.GetLogger(this.GetType())
                    .CriticalError(message, ex);

                // The rethrow makes OnStart fail. When reached from Timer_Tick, the exception
                // leaves the timer handler instead.
                throw new ApplicationException($"ASServiceSchedulerAppException - {message}");
            }
        }

        private void Timer_Tick(object sender, ElapsedEventArgs e)
        {
            lock (_stateLock)
            {
                // A tick that arrives after OnStop has set the flag starts nothing.
                if (_stopped)
                {
                    return;
                }
                // After the process exit, this also will by disable...
                _timer.Dispose();

                // Reschedule the service after every process run
                ScheduleService();
            }
        }

        private void Process_Exited(object sender, EventArgs e)
        {
            //... so it is enabled automatically
            lock (_stateLock)
            {
                // Skipped after OnStop, so the exit of the final run does not start another cycle.
                if (!_stopped)
                {
                    _timer.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Created on first use with the current _serviceName and then kept. It hides the base
        /// class EventLog inside this class.
        /// </summary>
        private ASEventLog EventLog
        {
            get
            {
                if (m_log == null)
                {
                    m_log = new ASEventLog(_serviceName);
                }
                return m_log;
            }
        }

    }
}
