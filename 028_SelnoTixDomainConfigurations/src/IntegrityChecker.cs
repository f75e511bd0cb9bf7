/*
 * Checks and, on request, repairs the CSV data files in a user's current account folder. Each file
 * is paired with a .csc file from the configuration directory, and a repair also takes a template
 * copy from the template directory. ExecuteIntegrityCheck and ExecuteIntegrityRepairing call
 * CsvIntegrityChecksOrRepairing, which runs 25 adapter types through CheckOrRepairCvsIntegrity and
 * IntegrityCheckOrRepair and throws one exception holding every collected failure.
 * ExecuteCSVIntegrityCheck instead calls 25 CheckCSVFileIntegrity_ methods and returns their
 * results as a list. Both paths share m_LastCheck, where a success stores a per-account-name time
 * that makes the checks skip that account for 24 hours; the directories are fixed once in the
 * constructor.
 */
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Domain.Configurations.Entity.Settings.CSVAdapterSettings;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;

namespace SelnoTix.Domain.Configurations
{
    /// <summary>
    ///     <para>Die IntegrityChecker-Klasse fuehrt Pruefungen der Integritaet des csv-Dateien aus.</para>
    /// </summary>
    public sealed class IntegrityChecker
    {
        #region Private Members

        /// <summary>
        /// Object handed out by Instance; it stays null until the first read of Instance, and
        /// Instance assigns it only once.
        /// </summary>
        private static IntegrityChecker instance = null;

        // Multi-Threaded Singleton Implementation - double-checked locking method
        private static readonly object syncRoot = new object();

        /// <summary>
        /// Static logger used by every object of this class: debug lines for paths and start/end
        /// markers, and CriticalError for failed runs.
        /// </summary>
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(IntegrityChecker));

        private System.Collections.Generic.ICollection<global::ASInterfaces.UserInterfaces.IUser> m_Users = null;
        /// <summary>
        /// Root of the template CSV copies. A repair passes a file from here, or from its
        /// Configuration, Nav or Xml subfolder, as the source to ASCSVHelper.IntegrityRepairing.
        /// </summary>
        private SelnoTix.Utility.ASIoUtility.ASDirectory m_TemplateDir = null;
        /// <summary>
        /// Every .csc file is looked up directly in this folder, even when the CSV file itself lies
        /// in a Configuration, Nav or Xml subfolder of the account.
        /// </summary>
        private SelnoTix.Utility.ASIoUtility.ASDirectory m_ConfigurationDir = null;
        /// <summary>
        /// Maps an account name to the time of its last successful check or repair, and a missing
        /// key means the next check runs. The key is the name alone, so two users whose current
        /// accounts share a name also share one entry.
        /// </summary>
        private System.Collections.Generic.Dictionary<string, DateTime> m_LastCheck = null;

        #endregion

        #region Constructor

        /// <summary>
        ///     <para>Konstruktor der IntegrityChecker-Klasse.</para>
        /// </summary>
        public IntegrityChecker()
        {
            m_Users = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers();

            // The template root comes from the program-files location for PPSDefaultConfig and is
            // wrapped in an ASDirectory here. The next line receives the configuration location
            // from GetProgramDataDir without wrapping it.
            m_TemplateDir = new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSPrograms.PPSDefaultConfig));
            m_ConfigurationDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramDataDir(SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration);

            #region Define locations only for development

            // Only whether the key exists matters: any value, even "false", replaces both
            // directories below, and only a missing key keeps the locations set above.
            string integrityCheckViaFixedFiles = ConfigurationManager.AppSettings["IntegrityCheckViaFixedFiles"];
            if (integrityCheckViaFixedFiles != null)
            {
                // Folder of the running assembly file. The two ".." segments in the format strings
                // climb two levels above it, so from a bin\Debug output folder they lead back to
                // the folder that holds bin.
                string executingDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);

                string tmpDir = string.Format(@"{0}\..\..\FixedFiles\ProgramFiles\System\PPS Default Config", executingDir);
                m_TemplateDir = new ASDirectory(tmpDir);

                // The replacement configuration folder sits under the same FixedFiles root as the
                // replacement template folder above.
                tmpDir = string.Format(@"{0}\..\..\FixedFiles\\AllAppData\SELNOTIX\PPS8\Configuration", executingDir);
                m_ConfigurationDir = new ASDirectory(tmpDir);
            }

            #endregion

            // Logs the final pair of folders after any override, so the log shows which locations
            // this object will use for all later calls.
            s_Log.DebugFormat("IntegrityChecke: TemplateDir: '{0}' - ConfigurationDir: '{1}'", m_TemplateDir, m_ConfigurationDir);

            // Starts empty, so the first check for every account name runs regardless of the
            // 24-hour rule.
            m_LastCheck = new System.Collections.Generic.Dictionary<string, DateTime>();
        }

        #endregion

        #region Instance

        /// <summary>
        ///     <para>Stellt die einzige Instanz der IntegrityChecker-Klasse dar.</para>
        /// </summary>
        public static IntegrityChecker Instance
        {
            get
            {
                // The outer test skips the lock once the object exists, so most reads do not
                // block.
                if (instance == null)
                {
                    lock (syncRoot)
                    {
                        // The inner test stops a thread that waited on the lock from building a
                        // second object after another thread has already set instance.
                        if (instance == null)
                        {
                            instance = new IntegrityChecker();
                        }
                    }
                }

                return instance;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        ///     <para>
        ///         Diese repariert die csv-Dateien des aktuellen Kontos des Benutzers.
        ///         Im Fehlerfall wird die Fehlermeldung zurueckgegeben, sonst null.
        ///     </para>
        /// </summary>
        public string ExecuteIntegrityRepairing(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // Remains null both on success and when user is null, so a null return does not tell
            // the caller whether any work was done.
            string error = null;

            if (user != null)
            {
                // Entry count taken before the work starts. The later ContainsKey tests run only
                // when the dictionary was non-empty at this moment; when it was empty, the key
                // cannot be present, so Add is the right branch.
                int countCount = m_LastCheck.Count;
                // Key into m_LastCheck. user.CurrentAccount must be non-null here, because the
                // user is the only value tested for null.
                string accountName = user.CurrentAccount.Name;
                string startText = string.Format("Start IntegrityRepairing of account '{0}'...", accountName);
                s_Log.Debug(startText);

                // Unlike ExecuteIntegrityCheck, this method has no 24-hour gate, so a repair runs
                // on every call with a non-null user.
                try
                {
                    // exec integrity check for csv files
                    CsvIntegrityChecksOrRepairing(user, true);

                    // The time is taken after the repair has finished, so the 24-hour window
                    // counts from its end. A repair ending at 10:00 makes an ExecuteIntegrityCheck
                    // at 09:59 the next day see 23.98 hours and skip.
                    DateTime dtNow = DateTime.Now;
                    // Dictionary.Add throws on an existing key, so a key that is already present
                    // is overwritten through the indexer instead.
                    if (countCount > 0 && m_LastCheck.ContainsKey(accountName))
                    {
                        m_LastCheck[accountName] = dtNow;
                    }
                    else
                    {
                        m_LastCheck.Add(accountName, dtNow);
                    }
                }
                catch (Exception ex)
                {
                    // For the InvalidOperationException thrown by CsvIntegrityChecksOrRepairing,
                    // the message is the joined per-type text, such as "STDFUEL: ..." followed by
                    // "FUEL: ..." on the next line. The logged message also includes the full
                    // exception text.
                    error = ex.Message;
                    string message = string.Format("An error occurred during integrityRepairing of account '{0}': {1}", accountName, ex);
                    s_Log.CriticalError(message);

                    // to try count it next time
                    if (countCount > 0 && m_LastCheck.ContainsKey(accountName))
                    {
                        // Dropping the entry forces the next ExecuteIntegrityCheck or
                        // ExecuteCSVIntegrityCheck to run, even though an earlier success was less
                        // than 24 hours ago.
                        m_LastCheck.Remove(accountName);
                    }
                }
                finally
                {
                    // Runs on both success and failure, so every start line in the log gets its
                    // end line.
                    s_Log.Debug("End IntegrityRepairing...");
                }
            }

            // Returns ex.Message text, not the exception, so callers only see the failure as a
            // non-null string.
            return error;
        }

        /// <summary>
        ///     <para>
        ///         Diese prueft die csv-Dateien des aktuellen Kontos des Benutzers, hoechstens einmal in 24 Stunden.
        ///         Im Fehlerfall wird die Fehlermeldung zurueckgegeben, sonst null.
        ///     </para>
        /// </summary>
        public string ExecuteIntegrityCheck(global::ASInterfaces.UserInterfaces.IUser user)
        {
            string error = null;

            if (user != null)
            {
                // Same pre-work snapshot as in ExecuteIntegrityRepairing; it decides between
                // updating and adding the entry after a successful check.
                int countCount = m_LastCheck.Count;
                string accountName = user.CurrentAccount.Name;

                // The check runs unless an entry exists and is younger than 24 hours.
                bool executeCheck = true;
                if (countCount > 0 && m_LastCheck.ContainsKey(accountName))
                {
                    // TotalHours is fractional and both times come from DateTime.Now. An entry
                    // from 08:00 skips a call at 07:59 the next day (23.98 hours), while a call at
                    // exactly 08:00 (24.0, not below 24) runs again.
                    if (DateTime.Now.Subtract(m_LastCheck[accountName]).TotalHours < 24)
                    {
                        executeCheck = false;
                    }
                }

                // A skipped call writes no log line and returns null, the same as a successful
                // check.
                if (executeCheck)
                {
                    string startText = string.Format("Start IntegrityCheck of account '{0}'...", accountName);
                    s_Log.Debug(startText);

                    // Passes repair as false, so each file goes to the CheckForValidCSVData
                    // overload in IntegrityCheckOrRepair instead of IntegrityRepairing.
                    try
                    {
                        // exec integrity check for csv files
                        CsvIntegrityChecksOrRepairing(user, false);

                        // Recorded only after all 25 types passed without the combined exception;
                        // this time starts the next 24-hour skip window.
                        DateTime dtNow = DateTime.Now;
                        if (countCount > 0 && m_LastCheck.ContainsKey(accountName))
                        {
                            m_LastCheck[accountName] = dtNow;
                        }
                        else
                        {
                            m_LastCheck.Add(accountName, dtNow);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Holds the joined per-type failure text from
                        // CsvIntegrityChecksOrRepairing, or the message of whatever other
                        // exception stopped the sequence.
                        error = ex.Message;
                        string message = string.Format("An error occurred during integritycheck of account '{0}': {1}", accountName, ex);
                        s_Log.CriticalError(message);

                        // to try count it next time
                        if (countCount > 0 && m_LastCheck.ContainsKey(accountName))
                        {
                            // Removing the entry lets the next call run the check again instead of
                            // trusting an older success.
                            m_LastCheck.Remove(accountName);
                        }
                    }
                    finally
                    {
                        // Logged whether the check passed, failed or threw, but not when the
                        // 24-hour gate skipped the check.
                        s_Log.Debug("End IntegrityCheck...");
                    }
                }
            }

            return error;
        }

        /// <summary>
        ///     <para>
        ///         Diese prueft und repariert die csv-Datei des angegebenen Adaptertyps.
        ///         Im Fehlerfall wird die Fehlermeldung zurueckgegeben, sonst null.
        ///     </para>
        /// </summary>
        public string ExecuteCheckAndRepairCvsIntegrity(CSVAdapterType adapterType, IUser user)
        {
            // Handles one adapter type with repair set to true. It neither reads nor updates
            // m_LastCheck, so there is no 24-hour gate. With null as the starting text, the result
            // is null on success or "TYPE: message" after a PelroVoException; other exceptions
            // reach the caller uncaught. The autoUpload and index types can be repaired only
            // through this method.
            return CheckOrRepairCvsIntegrity(true, adapterType, user, null);
        }

        /// <summary>
        /// Runs every adapter type in turn. An PelroVoException for one file is caught per
        /// type, so the following files are still processed. Any other exception stops the sequence
        /// and reaches the calling Execute method.
        /// </summary>
        private void CsvIntegrityChecksOrRepairing(global::ASInterfaces.UserInterfaces.IUser user, bool repair)
        {
            // The accumulator is passed through every call below, and each call returns it
            // unchanged or extended by one line.
            string errorMessage = null;

            // The order of these calls sets both the processing order and the order of the lines
            // in the joined error text. The autoUpload and index types are not part of this
            // sequence.
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.stdfuel, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.stdalt, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.fuel, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.fuelrules, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.acconfig, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.rmk18, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.aftnaddr, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.aptdata, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.crew, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.addinfo, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.callsign, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.userapt, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.usernav, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.stdvianotvia, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.eraalt, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.sidstaravlb, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.ppsprice, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.email, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.NoUpload, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.raim, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.taxi, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.adequate, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.mel, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.permit, user, errorMessage);
            errorMessage = CheckOrRepairCvsIntegrity(repair, CSVAdapterType.fuelstat, user, errorMessage);

            // Thrown only after all 25 types have run, so one bad file does not stop the others
            // from being checked or repaired. Both Execute callers catch it as Exception.
            if (!string.IsNullOrEmpty(errorMessage))
            {
                throw new InvalidOperationException(errorMessage);
            }
        }

        /// <summary>
        ///     <para>
        ///         Diese fuehrt die Integritaetspruefung auf die csv-Dateien aus.
        ///     </para>
        /// </summary>
        public System.Collections.Generic.List<SelnoTix.Foundation.PelroVo.CSVIntegrityResult> ExecuteCSVIntegrityCheck(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // The list stays empty when the account is skipped, so callers get zero entries
            // instead of 25 results.
            System.Collections.Generic.List<SelnoTix.Foundation.PelroVo.CSVIntegrityResult> result = new System.Collections.Generic.List<SelnoTix.Foundation.PelroVo.CSVIntegrityResult>();

            // In case the current account has already checked, it's not necessary to check again
            if (SkipAccountIntegrityCheck(user))
            {
                return result;
            }

            // Adds one result per file, 25 in all, in a fixed order. An exception thrown by a
            // helper is not caught here and leaves this method.
            result.Add(CheckCSVFileIntegrity_StandardFuel(user));
            result.Add(CheckCSVFileIntegrity_StandardAlternate(user));
            result.Add(CheckCSVFileIntegrity_Fuel(user));
            result.Add(CheckCSVFileIntegrity_FuelRules(user));
            result.Add(CheckCSVFileIntegrity_AircraftConfig(user));
            result.Add(CheckCSVFileIntegrity_Remark18(user));
            result.Add(CheckCSVFileIntegrity_AFTNAddress(user));
            result.Add(CheckCSVFileIntegrity_AirportData(user));
            result.Add(CheckCSVFileIntegrity_Crew(user));
            result.Add(CheckCSVFileIntegrity_AddInfo(user));
            result.Add(CheckCSVFileIntegrity_CallSign(user));
            result.Add(CheckCSVFileIntegrity_UserAirports(user));
            result.Add(CheckCSVFileIntegrity_UserNav(user));
            result.Add(CheckCSVFileIntegrity_StandardViaNotVia(user));
            result.Add(CheckCSVFileIntegrity_ERAAlternate(user));
            result.Add(CheckCSVFileIntegrity_SidStarAvailability(user));
            result.Add(CheckCSVFileIntegrity_PPSPrice(user));
            result.Add(CheckCSVFileIntegrity_Email(user));
            result.Add(CheckCSVFileIntegrity_NoUpload(user));
            result.Add(CheckCSVFileIntegrity_RAIM(user));
            result.Add(CheckCSVFileIntegrity_Taxi(user));
            result.Add(CheckCSVFileIntegrity_Adequate(user));
            result.Add(CheckCSVFileIntegrity_MEL(user));
            result.Add(CheckCSVFileIntegrity_Permit(user));
            result.Add(CheckCSVFileIntegrity_FuelStat(user));

            // All is tested on the 25 results. Only when every file reports NoErrors is the time
            // stored; any other severity leaves an old or missing entry as it was, so the next
            // call checks again.
            if (result.All(x => x.Severity == SelnoTix.Foundation.PelroVo.Enums.CSVIntegrityEnum.NoErrors))
            {
                RegisterAccountIntegrityCheck(user);
            }

            return result;
        }

        #region CSV File integrity

        /// <summary>
        /// Returns true only when the account name has an entry younger than 24 hours. The user is
        /// dereferenced without a null test, so a null user throws NullReferenceException here,
        /// unlike in the two Execute methods that return null for it.
        /// </summary>
        private bool SkipAccountIntegrityCheck(global::ASInterfaces.UserInterfaces.IUser user)
        {
            if (!m_LastCheck.ContainsKey(user.CurrentAccount.Name))
            {
                return false;
            }

            // Elapsed time since the last recorded success, taken from local DateTime.Now values.
            TimeSpan intervale = DateTime.Now.Subtract(m_LastCheck[user.CurrentAccount.Name]);

            // Exactly 24.0 hours or more counts as stale, which matches the "< 24" test in
            // ExecuteIntegrityCheck, so both paths share the same boundary.
            if (intervale.TotalHours >= 24)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Adds the entry or overwrites it with the current time, using the indexer for an existing
        /// key because Add would throw on a duplicate.
        /// </summary>
        private void RegisterAccountIntegrityCheck(global::ASInterfaces.UserInterfaces.IUser user)
        {
            if (m_LastCheck.ContainsKey(user.CurrentAccount.Name))
            {
                m_LastCheck[user.CurrentAccount.Name] = DateTime.Now;
            }
            else
            {
                m_LastCheck.Add(user.CurrentAccount.Name, DateTime.Now);
            }
        }

        /// <summary>
        /// stdfuel.csv    - Check the integrity of the StandardFuelAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_StandardFuel(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 19 columns, the same count that the stdfuel case in CheckOrRepairCvsIntegrity
            // passes, so both paths check this file against one shape.
            int numberOfColumns = 19;
            string templateCsvFileName = "stdfuel.csv";

            // The file lies directly in the account folder. The wrapped path's Name goes to the
            // helper as the file to check, and its FileName forms the .csc name below.
            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            // Path.ChangeExtension turns "stdfuel.csv" into "stdfuel.csc", which is looked up in
            // m_ConfigurationDir.
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            // The helper's result object is returned as it is. Unlike IntegrityCheckOrRepair, this
            // path never touches the template directory.
            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// stdalt.csv    - Check the integrity of the StandardAlternateAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_StandardAlternate(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 11 columns, matching the stdalt case; the file is read from the account root.
            int numberOfColumns = 11;
            string templateCsvFileName = "stdalt.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            // The result goes straight into the list built by ExecuteCSVIntegrityCheck.
            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// fuelrules.csv - Check the integrity of the FuelRulesAdapter or FuelrulesV8Adapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_Fuel(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // Checks fuelrules.csv with 20 columns, the values that the fuelrules case in
            // CheckOrRepairCvsIntegrity also uses.
            int numberOfColumns = 20;
            string templateCsvFileName = "fuelrules.csv";

            // fuelrules.csv is read from the account root, and its .csc partner is fuelrules.csc
            // in the configuration folder.
            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// fuel.csv       - Check the integrity of the FuelAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_FuelRules(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // Checks fuel.csv with 6 columns, matching the fuel case in CheckOrRepairCvsIntegrity.
            int numberOfColumns = 6;
            string templateCsvFileName = "fuel.csv";

            // fuel.csv is read from the account root, and its .csc partner is fuel.csc.
            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// acconfig.csv   - Check the integrity of the AircraftConfigAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_AircraftConfig(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 17 columns, matching the acconfig case; the file is read from the account root.
            int numberOfColumns = 17;
            string templateCsvFileName = "acconfig.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// rmk18.csv      - Check the integrity of the Remark18Adapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_Remark18(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 12 columns, matching the rmk18 case.
            int numberOfColumns = 12;
            string templateCsvFileName = "rmk18.csv";

            // The nested Combine places the file in the account's Configuration subfolder, because
            // an enum's ToString yields the member name. The .csc file stays in the root of
            // m_ConfigurationDir.
            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        ///  aftnaddr.csv   - Check the integrity of the AFTN address CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_AFTNAddress(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 12 columns, matching the aftnaddr case; the file is read from the account root.
            int numberOfColumns = 12;
            string templateCsvFileName = "aftnaddr.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// aptdata.csv    - Check the integrity of the AirportDataAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_AirportData(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 8 columns, matching the aptdata case.
            int numberOfColumns = 8;
            string templateCsvFileName = "aptdata.csv";

            // The file is read from the account's Nav subfolder, the same folder the aptdata case
            // uses for repairs.
            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// crew.csv       - Check the integrity of the CrewAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_Crew(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 5 columns, matching the crew case.
            int numberOfColumns = 5;
            string templateCsvFileName = "crew.csv";

            // The file is read from the account's Configuration subfolder, while crew.csc comes
            // from the configuration root.
            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// addinfo.csv    - Check the integrity of the AddInfoAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_AddInfo(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 11 columns, matching the addinfo case; the file is read from the account root.
            int numberOfColumns = 11;
            string templateCsvFileName = "addinfo.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// callsign.csv   - Check the integrity of the CallSignAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_CallSign(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 7 columns, matching the callsign case; the file is read from the account root.
            int numberOfColumns = 7;
            string templateCsvFileName = "callsign.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// userapt.csv    - Check the integrity of the UserAirportAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_UserAirports(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 10 columns, matching the userapt case.
            int numberOfColumns = 10;
            string templateCsvFileName = "userapt.csv";

            // The file is read from the account's Nav subfolder.
            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// usernav.csv    - Check the integrity of the UserNavAidAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_UserNav(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 10 columns, matching the usernav case.
            int numberOfColumns = 10;
            string templateCsvFileName = "usernav.csv";

            // The file is read from the account's Nav subfolder, while usernav.csc comes from the
            // configuration root.
            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// sidstaravlb.csv - Check the integrity of the Standard or Via NotVia Available Adapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_StandardViaNotVia(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // Checks sidstaravlb.csv with 11 columns from the Nav subfolder, the same values as
            // the stdvianotvia case.
            int numberOfColumns = 11;
            string templateCsvFileName = "sidstaravlb.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// eraalt.csv     - Check the integrity of the E.R.A. Alternate AirData Adapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_ERAAlternate(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 10 columns, matching the eraalt case; the file is read from the account root.
            int numberOfColumns = 10;
            string templateCsvFileName = "eraalt.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// sidstaravlb.csv - Check the integrity of the Standard or Via NotVia Available Adapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_SidStarAvailability(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // Checks sidstaravlb.csv with 11 columns from the Nav subfolder, matching the
            // sidstaravlb case.
            int numberOfColumns = 11;
            string templateCsvFileName = "sidstaravlb.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// ppsprice.csv   - Check the integrity of the PpsPriceAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_PPSPrice(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 4 columns, the smallest count in this class, matching the ppsprice case; the file is
            // read from the account root.
            int numberOfColumns = 4;
            string templateCsvFileName = "ppsprice.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// email.csv      - Check the integrity of the EmailAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_Email(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 14 columns, matching the email case.
            int numberOfColumns = 14;
            string templateCsvFileName = "email.csv";

            // This is the only check that reads from the account's Xml subfolder.
            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Xml.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// NoUpload.csv      - Check the integrity of the NoUploadAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_NoUpload(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 8 columns, matching the NoUpload case.
            int numberOfColumns = 8;
            string templateCsvFileName = "NoUpload.csv";

            // The mixed-case name is kept as given, so the path and the .csc name become
            // "NoUpload.csv" and "NoUpload.csc".
            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// raim.csv    - Check the integrity of the RAIMPredictionAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_RAIM(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 5 columns, matching the raim case.
            int numberOfColumns = 5;
            string templateCsvFileName = "raim.csv";

            // The file is read from the account's Configuration subfolder.
            ASFileName csvFilename = new ASFileName(Path.Combine(Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString()), templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// taxi.csv    - Check the integrity of the TaxiTimeAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_Taxi(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 13 columns, matching the taxi case; the file is read from the account root.
            int numberOfColumns = 13;
            string templateCsvFileName = "taxi.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// adequate.csv    - Check the integrity of the AdequateAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_Adequate(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 12 columns, matching the adequate case; the file is read from the account root.
            int numberOfColumns = 12;
            string templateCsvFileName = "adequate.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// mel.csv    - Check the integrity of the MelAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_MEL(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 27 columns, the largest count in this class, matching the mel case.
            int numberOfColumns = 27;
            string templateCsvFileName = "mel.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// permit.csv   - Check the integrity of the PermitAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_Permit(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 13 columns, matching the permit case; the file is read from the account root.
            int numberOfColumns = 13;
            string templateCsvFileName = "permit.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        /// <summary>
        /// fuelstat.csv   - Check the integrity of the FuelStatAdapter CSV-File
        /// </summary>
        private SelnoTix.Foundation.PelroVo.CSVIntegrityResult CheckCSVFileIntegrity_FuelStat(global::ASInterfaces.UserInterfaces.IUser user)
        {
            // 7 columns, matching the fuelstat case.
            int numberOfColumns = 7;
            string templateCsvFileName = "fuelstat.csv";

            ASFileName csvFilename = new ASFileName(Path.Combine(user.CurrentAccount.Path.Path, templateCsvFileName));
            string cscFilename = Path.Combine(m_ConfigurationDir.Name, Path.ChangeExtension(csvFilename.FileName, "csc"));

            // Last of the 25 results, so it ends the list returned by ExecuteCSVIntegrityCheck.
            return ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns);
        }

        #endregion
        #region CSVAdapterType Method

        /// <summary>
        /// Checks or repairs one file and returns the error text collected so far, extended by this
        /// file's PelroVoException message if one occurs. Other exception types pass through
        /// to the caller.
        /// </summary>
        private string CheckOrRepairCvsIntegrity(bool repair, CSVAdapterType adapterType, global::ASInterfaces.UserInterfaces.IUser user, string errorMessage)
        {
            // Stays empty for the first failure and becomes a line break once earlier text exists,
            // so the joined text has no leading blank line.
            string seperator = "";

            try
            {
                // The switch has no default branch, so an adapter type without a case does
                // nothing, and the incoming text is returned unchanged.
                switch (adapterType)
                {
                    case CSVAdapterType.stdfuel:
                        // Files at the account root take their template from the template root,
                        // and every case takes its .csc file from the configuration root.
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "stdfuel.csv", 19);
                        break;

                    case CSVAdapterType.stdalt:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "stdalt.csv", 11);
                        break;

                    case CSVAdapterType.fuel:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "fuel.csv", 6);
                        break;

                    case CSVAdapterType.fuelrules:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "fuelrules.csv", 20);
                        break;

                    case CSVAdapterType.acconfig:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "acconfig.csv", 17);
                        break;

                    case CSVAdapterType.rmk18:
                        // In the subfolder cases, both the template folder and the account folder
                        // gain the same subfolder (here Configuration), so the source copy and the
                        // target keep the same relative place.
                        IntegrityCheckOrRepair(
                              repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString())
                            , m_ConfigurationDir.Name, Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString())
                            , "rmk18.csv"
                            , 12
                        );
                        break;

                    case CSVAdapterType.aftnaddr:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "aftnaddr.csv", 12);
                        break;

                    case CSVAdapterType.aptdata:
                        // Nav subfolder on both the template side and the account side, 8 columns.
                        IntegrityCheckOrRepair(
                                repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , m_ConfigurationDir.Name, Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , "aptdata.csv"
                            , 8
                        );
                        break;

                    case CSVAdapterType.crew:
                        IntegrityCheckOrRepair(
                                repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString())
                            , m_ConfigurationDir.Name, Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString())
                            , "crew.csv"
                            , 5
                        );
                        break;

                    case CSVAdapterType.addinfo:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "addinfo.csv", 11);
                        break;

                    case CSVAdapterType.callsign:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "callsign.csv", 7);
                        break;

                    case CSVAdapterType.userapt:
                        IntegrityCheckOrRepair(
                              repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , m_ConfigurationDir.Name, Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , "userapt.csv"
                            , 10
                        );
                        break;

                    case CSVAdapterType.usernav:
                        IntegrityCheckOrRepair(
                                repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , m_ConfigurationDir.Name, Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , "usernav.csv"
                            , 10
                        );
                        break;

                    case CSVAdapterType.stdvianotvia:
                        // Nav subfolder on both sides for sidstaravlb.csv with 11 columns.
                        IntegrityCheckOrRepair(
                                repair,
                                Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , m_ConfigurationDir.Name
                            , Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , "sidstaravlb.csv"
                            , 11
                        );
                        break;

                    case CSVAdapterType.eraalt:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "eraalt.csv", 10);
                        break;

                    case CSVAdapterType.sidstaravlb:
                        IntegrityCheckOrRepair(
                                repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , m_ConfigurationDir.Name
                            , Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Nav.ToString())
                            , "sidstaravlb.csv"
                            , 11
                        );
                        break;

                    case CSVAdapterType.ppsprice:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "ppsprice.csv", 4);
                        break;

                    case CSVAdapterType.email:
                        // Xml subfolder on both sides, 14 columns; this is the only case that uses
                        // Xml.
                        IntegrityCheckOrRepair(
                                repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Xml.ToString())
                            , m_ConfigurationDir.Name
                            , Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Xml.ToString())
                            , "email.csv"
                            , 14
                        );
                        break;

                    case CSVAdapterType.NoUpload:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "NoUpload.csv", 8);
                        break;

                    case CSVAdapterType.raim:
                        IntegrityCheckOrRepair(
                                repair
                            , Path.Combine(m_TemplateDir.Name, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString())
                            , m_ConfigurationDir.Name
                            , Path.Combine(user.CurrentAccount.Path.Path, SelnoTix.Domain.ASInterfaces.SettingsInterfaces.PPSDataType.Configuration.ToString())
                            , "raim.csv"
                            , 5
                        );
                        break;

                    case CSVAdapterType.taxi:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "taxi.csv", 13);
                        break;

                    case CSVAdapterType.adequate:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "adequate.csv", 12);
                        break;

                    case CSVAdapterType.mel:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "mel.csv", 27);
                        break;

                    case CSVAdapterType.permit:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "permit.csv", 13);
                        break;

                    case CSVAdapterType.fuelstat:
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "fuelstat.csv", 7);
                        break;

                    case CSVAdapterType.autoUpload:
                        // autoupload.csv with 7 columns. The type is not in the
                        // CsvIntegrityChecksOrRepairing sequence, so it runs only through
                        // ExecuteCheckAndRepairCvsIntegrity.
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "autoupload.csv", 7);
                        break;

                    case CSVAdapterType.index:
                        // index.csv with 6 columns, also reachable only through
                        // ExecuteCheckAndRepairCvsIntegrity.
                        IntegrityCheckOrRepair(repair, m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount.Path.Path, "index.csv", 6);
                        break;
                }
            }
            catch (SelnoTix.Foundation.PelroVo.Exceptions.PelroVoException exception)
            {
                // Only PelroVoException is caught here, so this one file's failure is recorded and
                // the caller goes on to the next type.
                if (!string.IsNullOrEmpty(errorMessage))
                {
                    seperator = Environment.NewLine;
                }

                // The enum name in upper case labels each line. If stdfuel has already failed with
                // "A" and fuel now fails with "B", the text becomes "STDFUEL: A", a line break,
                // then "FUEL: B"; NoUpload would be labelled "NOUPLOAD".
                errorMessage = errorMessage + seperator + adapterType.ToString().ToUpper() + ": " + exception.Message;
            }

            // Returns null or the incoming text when nothing failed, so the accumulator is never
            // reset between calls.
            return errorMessage;
        }

        /// <summary>
        /// Builds three paths from the given folders: the account file to check, the template copy
        /// of the same file name, and the .csc file in the configuration folder. It then either
        /// repairs the account file or checks it.
        /// </summary>
        private void IntegrityCheckOrRepair(bool repair, string templateDir, string configurationDir, string csvDir, string csvFileName, int numberOfColumns)
        {
            // Account-side file; its FileName supplies the name used for both the template path
            // and the .csc path.
            ASFileName csvFilename = new ASFileName(Path.Combine(csvDir, csvFileName));
            // Despite its name, csvFile is the template copy under templateDir, and it is used
            // only as the repair source.
            string csvFile = Path.Combine(templateDir, csvFilename.FileName);

            // For "rmk18.csv" this gives configurationDir joined with "rmk18.csc", with no
            // subfolder even when csvDir has one.
            string cscFilename = Path.Combine(configurationDir, Path.ChangeExtension(csvFilename.FileName, "csc"));

            if (repair)
            {
                // Repairs the account file from the .csc file and the template copy, and returns
                // text describing the work or an empty/null result.
                string logInfo = ASCSVHelper.IntegrityRepairing(csvFilename.Name, cscFilename, csvFile, numberOfColumns);
                if (!string.IsNullOrEmpty(logInfo))
                {
                    // Only non-empty repair text is logged, so repairs that change nothing leave
                    // no debug line.
                    s_Log.Debug(logInfo);
                }
            }
            else
            {
                // This overload throws the validation exception, so a failed check is reported.
                SelnoTix.Foundation.PelroVo.Enums.CSVIntegrityEnum checkResult;
                // checkResult is not read afterwards. A failed check reaches
                // CheckOrRepairCvsIntegrity only as the exception from this call.
                ASCSVHelper.CheckForValidCSVData(csvFilename.Name, cscFilename, numberOfColumns, out checkResult);
            }
        }

        #endregion

        #endregion
    }
}
