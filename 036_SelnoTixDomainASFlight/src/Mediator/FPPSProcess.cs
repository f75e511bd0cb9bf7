/*
 * Runs the external PPS program as a subclass of Process and exchanges commands and results with
 * it through files in a communication directory of its own, named after a per-instance GUID.
 * Launch writes a Unicode ini file that lists data directories, the input directory and the name
 * of a named mutex, then starts the program with that ini path as its argument. A command is sent
 * by writing Action.win and then Signal.win into the input directory, and replies are found by
 * polling for files in an output directory, which are deleted once seen. From construction, a
 * background thread holds the named mutex until Kill, Close or Dispose pulses the shared lock
 * object. The nav data set and weather path can only be changed while no process is running.
 */
using System;
using System.IO;
using System.Text;
using System.Threading;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Wraps the PPS process and the file based communication with it.
    /// </summary>
    public class FPPSProcess : System.Diagnostics.Process
    {
        private const string PPS_NAV_TEMPLATE = "NAVDataSet;{0};{1};{2}";
        private SelnoTix.Domain.ASInterfaces.SettingsInterfaces.IDomainSettings m_Settings;
        private INAVDataSet m_navDataSet;
        private string initWxDataPath;
        /// <summary>
        /// Set by StartAliveMutexThread in the constructor and written into the ini by
        /// createPPSWinIni, so it is filled in before Launch can run.
        /// </summary>
        private string m_PPSSharedMutexName;
        /// <summary>
        /// Gives each instance its own communication directory, so concurrent PPS processes do not
        /// share command or signal files.
        /// </summary>
        private Guid m_processGuid;
        private EFlightCalculationType m_FlightCalculationType;
        private string m_OutputBuffer = "";
        private string m_ErrorBuffer = "";
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(FPPSProcess));
        /// <summary>
        /// Lock object on which the alive-mutex thread waits; Kill, Close and Dispose pulse it to
        /// let that thread release the mutex.
        /// </summary>
        private object mutexSyncObject = new object();

        private static readonly string s_SignalWinFileName = "Signal.win";
        private static readonly string s_ActionWinFileName = "Action.win";
        private static readonly string s_PPSIniFileName = "PPSWin_unicode.Ini";

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="flightCalculationType"></param>
        /// <param name="dataset">Nav data set; the most recent valid one is used when null</param>
        public FPPSProcess(EFlightCalculationType flightCalculationType, INAVDataSet dataset = null)
        {
            m_FlightCalculationType = flightCalculationType;
            m_processGuid = Guid.NewGuid();
            m_OutputBuffer = "";
            m_ErrorBuffer = "";
            if (dataset == null)
            {
                // With no data set given, the most recent valid installed nav data set as of the
                // current time is used.
                m_navDataSet = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(DateTime.Now, true);
            }
            else
            {
                m_navDataSet = dataset;
            }
            m_Settings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings;
            // Runs in the constructor so the mutex name exists before createPPSWinIni writes it
            // into the ini.
            StartAliveMutexThread();
        }

        /// <summary>
        /// Holds a named mutex on a background thread until the process is killed or closed.
        /// </summary>
        protected virtual void StartAliveMutexThread()
        {
            // A fresh GUID in the name keeps each instance's mutex distinct from that of any other
            // instance.
            m_PPSSharedMutexName = Guid.NewGuid().ToString() + "_PPSAliveMutex";
            // Created without initial ownership, because ownership has to be taken and released by
            // the same thread, and that is the background thread below.
            Mutex ppsSharedMutex = new Mutex(false, m_PPSSharedMutexName);
            new Thread(() =>
            {
                ppsSharedMutex.WaitOne();
                lock (mutexSyncObject)
                {
                    // Monitor.Wait gives up the lock and blocks until a Pulse from Kill, Close or
                    // Dispose, so the mutex stays owned for that whole span.
                    Monitor.Wait(mutexSyncObject);
                    ppsSharedMutex.ReleaseMutex();
                }
                ppsSharedMutex.Close();
            }) { IsBackground = true }.Start();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                lock (mutexSyncObject)
                {
                    // Wakes the alive thread so it releases and closes the named mutex.
                    Monitor.Pulse(mutexSyncObject);
                }
            }
            base.Dispose(disposing);
        }

        public INAVDataSet NavDataSet
        {
            get { return m_navDataSet; }
            set
            {
                // The data set is only read when the ini is written at launch, so changes are
                // refused while PPS is running.
                if (IsRunning)
                {
                    throw new InvalidOperationException("Nav data cannot be changed while PPS is active");
                }
                m_navDataSet = value;
            }
        }

        public ASDirectory GetPPSCommunicationBaseDir(bool createDir = false)
        {
            return new ASDirectory(m_Settings.TempCommunicationsFolder, "PPS Communication", createDir);
        }

        public virtual ASDirectory GetPPSCommunicationDir()
        {
            ASDirectory baseDir = GetPPSCommunicationBaseDir(true);
            // Each calculation type gets its own directory prefix. For example, a
            // RouteCompareSimple instance uses "PPS Communication/RC-<guid>", while a type not
            // listed here gets the bare GUID.
            if (m_FlightCalculationType == EFlightCalculationType.RouteCompareAdvanced || m_FlightCalculationType == EFlightCalculationType.RouteCompareSimple)
            {
                return new ASDirectory(baseDir, "RC-" + m_processGuid.ToString(), true);
            }
            if (m_FlightCalculationType == EFlightCalculationType.PDPBaselineCalculation)
            {
                return new ASDirectory(baseDir, "PDPI-" + m_processGuid.ToString(), true);
            }
            if (m_FlightCalculationType == EFlightCalculationType.PDPPointCandidateCalculation)
            {
                return new ASDirectory(baseDir, "PDPA-" + m_processGuid.ToString(), true);
            }
            return new ASDirectory(baseDir, m_processGuid.ToString(), true);
        }

        public virtual ASDirectory GetPPSTempDataDir()
        {
            // Not created here; createPPSWinIni creates this directory when it writes the ini.
            return new ASDirectory(GetPPSCommunicationDir(), "PPSTempData", false);
        }

        public virtual ASDirectory GetInputDataDir()
        {
            ASDirectory inputDir = new ASDirectory(GetPPSCommunicationDir(), "Input Data", true);
            if (!inputDir.Exists)
            {
                inputDir.Create(false);
            }
            return inputDir;
        }

        /// <summary>
        /// Returns one output directory per id and creates it if missing. A null or empty id throws
        /// ASFlightException.
        /// </summary>
        public virtual ASDirectory GetOutputDataDirName(string flightId)
        {
            if (string.IsNullOrEmpty(flightId))
            {
                throw new ASFlightException("Unable to create a new output data directory.", SeverityLevel.Error);
            }
            ASDirectory outputDir = GetPPSCommunicationDir() + "Output Data" + flightId;
            if (!outputDir.Exists)
            {
                outputDir.Create(false);
            }
            return outputDir;
        }

        public ASFileName GetPPSIniFileName()
        {
            return new ASFileName(Path.Combine(GetInputDataDir().Name, s_PPSIniFileName));
        }

        public ASFileName GetSignalWinFileName()
        {
            return new ASFileName(Path.Combine(GetInputDataDir().Name, s_SignalWinFileName));
        }

        public ASFileName GetActionWinFileName()
        {
            return new ASFileName(getActionWinFileName());
        }

        public string OutputBuffer
        {
            get { return m_OutputBuffer; }
            set { m_OutputBuffer = value; }
        }

        public string ErrorBuffer
        {
            get { return m_ErrorBuffer; }
            set { m_ErrorBuffer = value; }
        }

        public bool SendPPSCommand(string command)
        {
            // Short-circuits: nothing is written when PPS is not running, and an empty command
            // returns false before any signal is sent. Action.win is written before Signal.win, so
            // the command is in place when PPS sees the signal.
            if (!IsRunning || !createActionWin(command) || !SendSignal())
            {
                return false;
            }
            return true;
        }

        protected virtual bool sendIsAlivePPSCommand(Guid guid)
        {
            StringBuilder builder = new StringBuilder();
            // The request is two "key;value" lines: the is-alive action, and the output directory
            // where PPS is expected to place its alive file.
            builder.AppendLine(string.Format("{0};{1}", Strings.ActionPrefix, Strings.PPSActionIsAlive));
            builder.AppendLine(string.Format("{0};{1}", Strings.OutputDataDirPrefix, GetOutputDataDirName(guid.ToString()).Name));
            return IsRunning && createActionWin(builder.ToString()) && SendSignal();
        }

        public virtual bool Launch(string ppsPath, bool fastStart = false)
        {
            // The weather path is taken from settings at each launch, replacing any value set
            // through InitWxDataPath. startPPS is then called without start verification.
            initWxDataPath = m_Settings.WXDataPath.Path;
            if (!createPPSWinIni())
            {
                return false;
            }
            return startPPS(ppsPath, false);
        }

        public string InitWxDataPath
        {
            get { return initWxDataPath; }
            set
            {
                if (IsRunning)
                {
                    throw new InvalidOperationException("Cannot change path while PPS is running");
                }
                initWxDataPath = value;
            }
        }

        public virtual bool IsRunning
        {
            get
            {
                // Refresh updates the cached process state. HasExited throws
                // InvalidOperationException when no process has been started, and that case is
                // reported as not running.
                Refresh();
                try
                {
                    return !HasExited;
                }
                catch (InvalidOperationException)
                {
                    return false;
                }
            }
        }

        public virtual bool IsPPSAlive(int timeOutSeconds = -1)
        {
            return IsPPSAlive(Guid.NewGuid(), timeOutSeconds);
        }

        public virtual bool IsPPSAlive(Guid guid, int timeOutSeconds = -1)
        {
            if (HasExited)
            {
                return false;
            }
            if (!sendIsAlivePPSCommand(guid))
            {
                return false;
            }
            string aliveFile = Path.Combine(GetOutputDataDirName(guid.ToString()).Name, Strings.PPSAliveFileName);
            // A negative timeout falls back to 5 seconds, while 0 stays 0.
            if (timeOutSeconds < 0)
            {
                timeOutSeconds = 5;
            }
            // The result is ignored. This first waits up to the timeout for the signal file and
            // throws if PPS exits, then a second window of the same length looks for the alive
            // file. With the default, that is up to about 5 s plus 5 s.
            WaitForSignal(timeOutSeconds, guid);
            DateTime timeOut = DateTime.Now.AddSeconds(timeOutSeconds);
            int waitFactor = 1;
            while (DateTime.Now < timeOut)
            {
                Refresh();
                if (HasExited)
                {
                    return false;
                }
                try
                {
                    if (File.Exists(aliveFile))
                    {
                        // The short pause before deleting doubles after each IOException: 10 ms,
                        // then 20, then 40.
                        Thread.Sleep(10 * waitFactor);
                        File.Delete(aliveFile);
                        return true;
                    }
                }
                catch (IOException ex)
                {
                    waitFactor *= 2;
                    m_log.Warning("Error occurred when trying to delte PPS alive file", ex);
                }
            }
            return false;
        }

        public new virtual void Kill()
        {
            try
            {
                base.Kill();
            }
            finally
            {
                // The pulse sits in finally so the alive thread is released even when base.Kill
                // throws.
                lock (mutexSyncObject)
                {
                    Monitor.Pulse(mutexSyncObject);
                }
            }
        }

        public new virtual void Close()
        {
            try
            {
                base.Close();
                // AfterClose runs only if base.Close completed without throwing.
                AfterClose();
            }
            finally
            {
                lock (mutexSyncObject)
                {
                    Monitor.Pulse(mutexSyncObject);
                }
            }
        }

        protected virtual void AfterClose()
        {
        }

        protected virtual bool createActionWin(string command)
        {
            if (string.IsNullOrEmpty(command))
            {
                return false;
            }
            // Overwrites any previous command file in UTF-16, the same encoding used for the ini.
            File.WriteAllText(GetActionWinFileName().Name, command, Encoding.Unicode);
            return true;
        }

        public virtual bool WaitForSignal(int timeOutSeconds, Guid calcGuid)
        {
            try
            {
                string signalFile = Path.Combine(GetOutputDataDirName(calcGuid.ToString()).Name, Strings.SignalDosFileName);
                DateTime start = DateTime.Now;
                DateTime timeOut = start.AddSeconds(timeOutSeconds);
                int retries = 0;
                // As a do-while, the file is checked at least once even with a zero timeout, and
                // checks come every 500 ms.
                do
                {
                    Refresh();
                    Thread.Sleep(500);
                    if (HasExited)
                    {
                        // Thrown inside the try block, so it reaches the caller wrapped in
                        // PPSFlightCalculatorAdapterException, like every other failure here.
                        throw new ASFlightLogCalculationException("PPS crashed while waiting for result!");
                    }
                    if (File.Exists(signalFile))
                    {
                        Thread.Sleep(10);
                        while (true)
                        {
                            try
                            {
                                File.Delete(signalFile);
                                break;
                            }
                            catch (IOException ex)
                            {
                                // Up to 10 retries with waits of 200, 400 and so on up to 2000 ms
                                // (11 s in total) before the IOException is rethrown.
                                if (retries < 10)
                                {
                                    retries++;
                                    Thread.Sleep(retries * 200);
                                    m_log.Warning("Exception occurred while trying to delete signal file", ex);
                                }
                                else
                                {
                                    throw;
                                }
                            }
                        }
                        // True is returned once the signal file has been deleted.
                        return true;
                    }
                } while (DateTime.Now < timeOut);
            }
            catch (Exception ex)
            {
                throw new PPSFlightCalculatorAdapterException(ex);
            }
            // Reached only on timeout, in which case no signal file was deleted.
            return false;
        }

        public virtual bool SendSignal()
        {
            // Only the file's existence matters as the signal; the timestamp content just marks
            // when it was written. IO errors are not caught and propagate to the caller.
            File.WriteAllText(GetSignalWinFileName().Name, string.Format("{0} {1}", DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
            return true;
        }

        protected virtual bool startPPS(string ppsPath, bool verifyStart = false)
        {
            string programFile = "";
            string iniFile = "";
            try
            {
                programFile = Path.Combine(ppsPath, Strings.PPSProgramFileName);
                iniFile = GetPPSIniFileName().Name;
                if (File.Exists(programFile))
                {
                    System.Diagnostics.ProcessStartInfo info = new System.Diagnostics.ProcessStartInfo(programFile);
                    info.WorkingDirectory = ppsPath;
                    // PPS receives the ini path as its only argument and runs from its own install
                    // directory.
                    info.Arguments = iniFile;
                    info.UseShellExecute = true;
                    // Subclasses can adjust the start info here before it is assigned and the
                    // process is started.
                    OnCreateProcessStartInfo(info);
                    EnableRaisingEvents = true;
                    StartInfo = info;
                    m_log.Info("Starting PPS process");
                    if (Start())
                    {
                        // With verification, IsPPSAlive waits up to 100 seconds for the signal and
                        // again for the alive file, and a failure throws below.
                        if (verifyStart && IsPPSAlive(100))
                        {
                            AfterStart();
                        }
                        else if (!verifyStart)
                        {
                            AfterStart();
                        }
                        else
                        {
                            throw new ApplicationException(Strings.ERR_COULD_NOT_VERIFY_PPS_ALIVE);
                        }
                    }
                    return !HasExited;
                }
                // Caught just below, so a missing executable also surfaces as ApplicationException
                // with the general run error message followed by the inner exception text.
                throw new ApplicationException(Strings.ERR_PPS_WIN_PROGRAM_NOT_FOUND);
            }
            catch (Exception ex)
            {
                throw new ApplicationException(string.Format("{0}\r\n{1}", Strings.ERR_RUNNING_PPS_WIN, ex));
            }
        }

        protected virtual void AfterStart()
        {
        }

        protected virtual void OnCreateProcessStartInfo(System.Diagnostics.ProcessStartInfo info)
        {
            string ppsDebug = System.Configuration.ConfigurationManager.AppSettings["PPSDebug"];
            // Only an AppSettings value of "true", in any letter case, shows a minimized window; a
            // missing or other value hides it.
            if (string.IsNullOrWhiteSpace(ppsDebug) || !ppsDebug.Equals("true", StringComparison.InvariantCultureIgnoreCase))
            {
                info.CreateNoWindow = true;
                info.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                return;
            }
            info.WindowStyle = System.Diagnostics.ProcessWindowStyle.Minimized;
        }

        protected virtual bool createPPSWinIni()
        {
            // Created here, and used both as the user temp directory and as the log directory in
            // the ini.
            ASDirectory tempDataDir = new ASDirectory(GetPPSCommunicationDir(), "PPSTempData", true);
            StringBuilder builder = new StringBuilder();
            // Each ini line is "key;value". The mutex name line lets PPS find the mutex this
            // object holds.
            builder.AppendLine(string.Format("{0};{1}", Strings.PPSStartupCmd_CompanyDataDir, m_Settings.GetSharedDataDir((global::ASInterfaces.UserInterfaces.IAccount)null)));
            builder.AppendLine(string.Format("{0};{1}", Strings.PPSStartupCmd_CommonAppDataDir, m_Settings.ProgramDataPath.Name));
            builder.AppendLine(string.Format("{0};{1}", Strings.PPSStartupCmd_UserTempDir, tempDataDir));
            builder.AppendLine(string.Format("{0};{1}", Strings.InputDataDirPrefix, GetInputDataDir().Name));
            builder.AppendLine(string.Format("{0};{1}", Strings.PPSCommandPrefix, Strings.PPSCommand));
            builder.AppendLine(string.Format("{0};{1}", Strings.PPSSharedMutexNamePrefix, m_PPSSharedMutexName));
            builder.AppendLine(string.Format("{0};{1}", "NavDataDir", m_Settings.GetLegacyNavPath(m_navDataSet)));
            builder.AppendLine(string.Format("{0};{1}", "WxDataDir", initWxDataPath));
            builder.AppendLine(string.Format("{0};{1}", "MetDataDir", m_Settings.METDataPath.Path));
            builder.AppendLine(string.Format("{0};{1}", "LogDirectory", tempDataDir));
            // Subclasses append extra lines after the standard entries, before the file is
            // written.
            OnWriteIniFile(builder);
            File.WriteAllText(GetPPSIniFileName().Name, builder.ToString(), Encoding.Unicode);
            return true;
        }

        protected virtual void OnWriteIniFile(StringBuilder builder)
        {
        }

        protected virtual void outputDataReceived(object sender, System.Diagnostics.DataReceivedEventArgs e)
        {
            if (!string.IsNullOrEmpty(e.Data))
            {
                // Non-empty lines are appended without any separator between them.
                m_OutputBuffer += e.Data;
            }
        }

        protected virtual void errorDataReceived(object sender, System.Diagnostics.DataReceivedEventArgs e)
        {
            if (!string.IsNullOrEmpty(e.Data))
            {
                m_ErrorBuffer += e.Data;
            }
        }

        protected virtual ASDirectory getOutputDataDirName(EFlightSpecification flightSpec)
        {
            // Builds the id from the current account's ICAO_ID and the specification's unique id.
            // For example, account "ABC" and id 42 give output directory id "ABC@42".
            return GetOutputDataDirName(flightSpec.User.CurrentAccount.ICAO_ID + "@" + flightSpec.UniqueId.ToString());
        }

        protected virtual string getActionWinFileName()
        {
            // Action.win is placed in the input directory beside Signal.win and the ini.
            return Path.Combine(GetInputDataDir().Name, s_ActionWinFileName);
        }
    }
}
