/*
 * Reads airport and flight-calculation data from files on disk, drives an external calculation
 * process through named semaphores, and runs database commands for flight specifications. The
 * adequate-airport adapter reads the first comma-separated field of each line and resolves it
 * through the airport manager. It caches the result until its file-change reload strategy fires;
 * it then empties the cache and raises DataChanged so the next call re-reads the file. The file
 * content loader reads the main log, recalc and route files from a directory in a single-byte
 * encoding, and only the main log is required. The semaphore-enabled process creates two uniquely
 * named semaphores and writes their names into the ini content. It releases one to signal and
 * waits on the other in five-second slices while watching for process exit.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightLog;
using SelnoTix.Domain.ASFlight.Entity.StandardAlternate;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using Microsoft.VisualBasic.FileIO;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters
{
    #region File MediatorAdapter
    /// <summary>
    /// Callers read the cached list through GetAvailableAdequateAirports and subscribe to
    /// DataChanged to learn when that cache was emptied.
    /// </summary>
    public class MAvailableAdequateAirportTextFileAdapter : IMWXDataAdapter, IMAvailableAdequateAirportTextFileAdapter
    {
        /// <summary>
        /// Resolves four-character codes to airport objects; obtained for the current UTC time and
        /// the given user.
        /// </summary>
        readonly global::ASInterfaces.ManagerInterfaces.IAirportManager airportManagerInstance;
        /// <summary>
        /// Cache of resolved airports; an empty list is treated as not yet loaded.
        /// </summary>
        private List<NavigationDatabase.Interfaces.IAirport> m_AdequateAirportList;
        private Utility.ASIoUtility.ASFileName m_CSVPath;
        private string m_Filename = "Adequate.pps";

        /// <summary>
        /// Throws a critical ASFlightException when the file is absent, so an instance only exists
        /// if the file existed at construction time.
        /// </summary>
        public MAvailableAdequateAirportTextFileAdapter(global::ASInterfaces.UserInterfaces.IUser user, string dirPath)
        {
            this.airportManagerInstance = Domain.Airport.AirportManager.GetInstance(DateTime.UtcNow, user);
            m_AdequateAirportList = new List<NavigationDatabase.Interfaces.IAirport>();
            // Joins with a backslash, e.g. dirPath "C:\data" gives "C:\data\Adequate.pps".
            this.m_CSVPath = new Utility.ASIoUtility.ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));
            if (!this.m_CSVPath.Exists)
            {
                throw new ASFlightException(string.Format("{0} not found, path was: {1}", m_Filename, this.m_CSVPath.Name), SeverityLevel.Critical);
            }
            // The reload strategy watches this file and its DataChanged event empties the cache
            // through ReloadStrategy_DataChanged.
            this.ReloadStrategy = new MFileChangedDataReloadStrategy(this.m_CSVPath);
            this.ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        public IEnumerable<NavigationDatabase.Interfaces.IAirport> GetAvailableAdequateAirports()
        {
            if (m_AdequateAirportList == null)
            {
                m_AdequateAirportList = new List<NavigationDatabase.Interfaces.IAirport>();
            }
            // A non-empty cache is returned directly; a file that yields no resolvable code leaves
            // the list empty, so every later call parses it again.
            if (m_AdequateAirportList.Any())
            {
                return m_AdequateAirportList;
            }
            // Read from file
            if (this.m_CSVPath.Exists)
            {
                // If the file disappeared after construction, parsing is skipped and the empty
                // list is returned instead of throwing.
                using (TextFieldParser csvReader = new TextFieldParser(this.m_CSVPath.Name))
                {
                    csvReader.TextFieldType = FieldType.Delimited;
                    csvReader.SetDelimiters(new string[] { "," });

                    while (!csvReader.EndOfData)
                    {
                        try
                        {
                            string[] lineLocation = csvReader.ReadFields();
                            // Only lines whose first field is exactly four characters are looked
                            // up, e.g. "ABCD,x" is used while "ABC" or an empty first field is
                            // ignored.
                            if (lineLocation != null && lineLocation.Length > 0 && !string.IsNullOrWhiteSpace(lineLocation[0]) && lineLocation[0].Length == 4)
                            {
                                NavigationDatabase.Interfaces.IAirport apt = this.airportManagerInstance.GetAirportByICAO(lineLocation[0]);
                                // Codes the airport manager does not know are skipped without
                                // logging.
                                if (apt != null)
                                {
                                    m_AdequateAirportList.Add(apt);
                                }
                            }
                        }
                        catch (MalformedLineException e)
                        {
                            // A malformed line is logged and skipped, and parsing continues with
                            // the next line.
                            ASLogManager.Instance.GetLogger(typeof(MAvailableAdequateAirportTextFileAdapter)).Warning("Line " + e.Message + "is not valid and will be skipped.");
                        }
                    }
                }
            }

            // Returns the cached list instance itself, so a caller holding it sees it emptied when
            // the file changes.
            return m_AdequateAirportList;
        }

        public event EventHandler DataChanged;
        protected virtual void OnDataChanged(EventArgs e)
        {
            // Copying the delegate to a local keeps the null check and the call on the same
            // handler list even if subscribers change in between.
            EventHandler handler = DataChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            // Clearing rather than replacing the list empties references that callers already
            // hold, and forces the next read from the file.
            m_AdequateAirportList.Clear();
            this.OnDataChanged(new EventArgs());
        }

        public ASInterfaces.ManagerInterfaces.DataReload.IMDataReloadStrategy ReloadStrategy { get; set; }
    }
    #endregion

    #region File MediatorAdapter

    /// <summary>
    /// Gathers the three calculation output files of one directory into a single content object.
    /// </summary>
    public class MFlightFileContentLoader
    {
        public IEFlightLogFileContent GetFlightFileContent(Utility.ASIoUtility.ASDirectory directory)
        {
            return this.getFlightLogFileContent(directory);
        }

        /// <summary>
        /// The main log is mandatory and any failure reading it is rethrown; recalc and route
        /// failures are only logged and leave empty strings, e.g. a missing route file yields main
        /// log and recalc content with an empty route.
        /// </summary>
        private IEFlightLogFileContent getFlightLogFileContent(Utility.ASIoUtility.ASDirectory directory)
        {
            string mainLogContent;
            try
            {
                mainLogContent = this.GetMainLogFileContent(directory);
                if (string.IsNullOrEmpty(mainLogContent))
                {
                    throw new PPSFlightCalculatorAdapterException(Ressources.Strings.ERR_PPS_CALC_RESULT_FILE_IS_EMPTY);
                }
            }
            catch (Exception e)
            {
                // Wraps every main-log failure, including the file-not-found and empty-content
                // exceptions, so callers see one exception type with the cause inside.
                throw new ASFlightLogCalculationException("Error getting mainlog", e);
            }

            string recalcContent = string.Empty;
            try
            {
                recalcContent = this.GetRecalcFileContent(directory);
            }
            catch (Exception ex)
            {
                s_logger.Warning("Exception while trying to read recalc file", ex);
            }

            string routeContent = string.Empty;
            try
            {
                routeContent = this.GetRouteFileContent(directory);
            }
            catch (Exception ex)
            {
                s_logger.Warning("Exception while trying to read route file", ex);
            }

            return new ELegacyFlightLogContent(mainLogContent, recalcContent, routeContent);
        }

        protected string GetMainLogFileContent(Utility.ASIoUtility.ASDirectory directory)
        {
            // File names come from resource strings, so the directory must contain files named
            // exactly as those resources say.
            return GetOutputContent(Path.Combine(directory.Path, Ressources.Strings.MainLogFilename));
        }

        protected string GetRouteFileContent(Utility.ASIoUtility.ASDirectory directory)
        {
            return GetOutputContent(Path.Combine(directory.Path, Ressources.Strings.RoutePPSFilename));
        }

        protected string GetRecalcFileContent(Utility.ASIoUtility.ASDirectory directory)
        {
            return GetOutputContent(Path.Combine(directory.Path, Ressources.Strings.RecalcPPSFilename));
        }

        private static string GetOutputContent(string path)
        {
            Encoding encoding;
            if (Legacy.PPS2CBSettings.SpecialTextEncoding) // Read from Windows-1252 format
            {
                encoding = Encoding.GetEncoding(1252);
            }
            else
            {
                // ISO-8859-1 is used when the special encoding setting is off.
                encoding = Encoding.GetEncoding("iso-8859-1");
            }

            // A missing file is logged with its full path before the not-found exception is
            // thrown.
            if (File.Exists(path))
            {
                String content = String.Empty;
                // Create a new StreamReader, if autoIdentifyByteOrderMark is true, the encoding wont be used.
                // We read the byte order mark to avoid weird Unicode surrounding the text. We pass the FileStream object to the StreamReader object
                // in order to read the encoding of the file (byte order mark) and read the characters correctly. By doing this, the UI receives data
                // without special characters at the beginning of the body.
                using (StreamReader reader =
                   new StreamReader(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
                       , encoding))
                {
                    // Disposing the reader also closes the wrapped FileStream; read sharing lets
                    // other readers open the file meanwhile.
                    content = ReadOutputFile(reader);
                }
                return content;
            }
            else
            {
                ASLogManager.Instance.GetLogger(typeof(MFlightFileContentLoader)).Warning("Expected file path: " + path + " not found!");
                throw new PPSFlightCalculatorAdapterException(Ressources.Strings.ERR_PPS_CALC_RESULT_FILE_NOT_FOUND);
            }
        }

        private static String ReadOutputFile(StreamReader reader)
        {
            var content = reader.ReadToEnd();
            // Whitespace-only content counts as unreadable, so for the main log it ends as
            // ASFlightLogCalculationException and for recalc or route as a logged warning with
            // empty content.
            if (string.IsNullOrWhiteSpace(content))
            {
                throw new PPSFlightCalculatorAdapterException("Can't access file");
            }
            return content;
        }

        /// <summary>
        /// One static logger serves the warnings of all instances.
        /// </summary>
        static ASLog s_logger = ASLogManager.Instance.GetLogger(typeof(MFlightFileContentLoader));
    }

    /// <summary>
    ///   This class extends the standard FPPSProcess with a semaphore wait. The names of the two
    ///   semaphores, s1 & s2, are written to the ini file.
    /// </summary>
    public class PPSSemaphoreEnabledProcess : FPPSProcess
    {
        /// <summary>
        /// Waited on in WaitForSignal; created with count 0 and maximum 1.
        /// </summary>
        private Semaphore s1;

        /// <summary>
        /// Released in SendSignal; created with count 0 and maximum 1.
        /// </summary>
        private Semaphore s2;

        private string s1Name;

        private string s2Name;

        /// <summary>
        /// True before AfterStart and again after AfterClose; while false, liveness is judged only
        /// by HasExited.
        /// </summary>
        private bool longAlive = true;

        public PPSSemaphoreEnabledProcess(EFlightCalculationType flightCalculationType,
            INAVDataSet nav = null)
            : base(flightCalculationType, nav)
        {
            // Fresh GUID names per instance keep concurrent instances from sharing the same
            // system-wide named semaphores.
            s1Name = Guid.NewGuid().ToString();
            s2Name = Guid.NewGuid().ToString();
            // Initial count 0 makes every wait block until a release; a release while the count is
            // already 1 throws SemaphoreFullException.
            s1 = new Semaphore(0, 1, s1Name);
            s2 = new Semaphore(0, 1, s2Name);
        }

        protected override void Dispose(bool disposing)
        {
            // The semaphores are closed only on explicit disposal, then the base cleanup runs.
            if (disposing)
            {
                s1.Close();
                s2.Close();
            }
            base.Dispose(disposing);
        }

        protected override void AfterClose()
        {
            base.AfterClose();
            longAlive = true;
        }

        protected override void AfterStart()
        {
            base.AfterStart();
            longAlive = false;
        }

        protected override void OnWriteIniFile(StringBuilder builder)
        {
            // Writes lines of the form "s1Name;<guid>" so the semaphore names can be found by key
            // in the ini content.
            builder.AppendLine(string.Format("{0};{1}", "s1Name", s1Name));
            builder.AppendLine(string.Format("{0};{1}", "s2Name", s2Name));
        }

        public override bool IsPPSAlive(Guid guid, int timeOutSeconds = -1)
        {
            // Outside the started window the base check with the guid and timeout is used; while
            // running only the exit state is checked.
            if (longAlive)
            {
                return base.IsPPSAlive(guid, timeOutSeconds);
            }
            return !HasExited;
        }

        public override bool SendSignal()
        {
            // Raises s2 to count 1; a second call before that count is consumed throws
            // SemaphoreFullException instead of returning.
            s2.Release();
            return true;
        }

        public override bool WaitForSignal(int timeOutSeconds, Guid calcGuid)
        {
            // Waits in 5-second slices while counting seconds in steps of 5, e.g. timeOutSeconds
            // 12 gives slices at 0, 5 and 10, up to 15 seconds; 0 or less returns false at once.
            for (int i = 0; i < timeOutSeconds; i += 5)
            {
                var isSignaled = s1.WaitOne(5000);
                if (isSignaled)
                {
                    return true;
                }
                // After each unsignalled slice, process information is refreshed and a process
                // that has exited ends the wait early with false.
                Refresh();
                if (HasExited)
                {
                    return false;
                }
            }
            return false;
        }
    }
    #endregion

    #region Database MediatorAdapter
    /// <summary>
    /// Each override builds a command from its SQL text through the base createSqlCommand and runs
    /// it as a non-query.
    /// </summary>
    public class MFlightDBTransaction : MGenericDBTransaction<Guid, EFlightSpecification>
    {
        public MFlightDBTransaction(string connectionString)
            : base(connectionString)
        {

        }

        #region MGenericDBTransaction<Guid,EFlightSpecification> Members

        protected override void Insert(Guid identification, EFlightSpecification data)
        {
            string sql = "insert into ";
            IDbCommand insertCmd = this.createSqlCommand(sql);

            insertCmd.ExecuteNonQuery();
        }

        protected override void Update(Guid identification, EFlightSpecification data)
        {
            string sql = "update ";
            IDbCommand updateCmd = this.createSqlCommand(sql);

            updateCmd.ExecuteNonQuery();
        }

        protected override void Delete(Guid identification, EFlightSpecification data)
        {
            string sql = "delete from ";
            IDbCommand deleteCmd = this.createSqlCommand(sql);

            deleteCmd.ExecuteNonQuery();
        }

        #endregion
    }
    #endregion
}
