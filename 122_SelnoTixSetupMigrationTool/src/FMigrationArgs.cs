/*
 * Turns the command line into mode flags and file paths, and later lets option elements from the
 * loaded migration file override several of them. The constructor matches switches
 * case-insensitively. It picks existing .xml arguments as either the rollback log or the parameter
 * file, then fills in defaults. FMigrationHandler calls SetOptions after the parameter file has
 * loaded. The log and rollback file properties fall back to fixed paths in the temp folder when no
 * name was set.
 */
using System;
using System.Linq;
using System.Xml;
using SelnoTix.Utility.ASErrorHandling;
using System.IO;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides command line arguments for the migration tool.
    /// </summary>
    public class FMigrationArgs
    {
        string m_executablePath;
        string[] m_args;
        bool m_install;
        bool m_debugging;

        bool m_rollBack;
        bool m_autoRollBack;
        bool m_rollBackDisabled;
        bool m_liveUpdate;
        string m_currentDirectory;
        bool m_cleanup;

        string m_parameterFileName = "";
        string m_logFilename = "";
        string m_rollbackFilename = "";
        bool m_ReplaceLogfile = true;
        string m_executedSubscriptFolder = "";
        /// <summary>
        /// Initializes a new instance of FMigrationArgs.
        /// </summary>
        /// <param name="args">The returns array from the Environment.GetCommandLineArgs() method.</param>
        public FMigrationArgs(string executablePath, string[] args)
        {
            m_executablePath = executablePath;
            // The executable's folder is where the default MigrationParms.xml is looked for.
            m_currentDirectory = Path.GetDirectoryName(executablePath);
            m_args = args;
            // Contains with OrdinalIgnoreCase compares whole arguments, so "/LiveUpdate" matches
            // but "/liveupdate:x" does not.
            m_liveUpdate = args.Contains("/liveupdate", StringComparer.OrdinalIgnoreCase);
            m_install = args.Contains("/install", StringComparer.OrdinalIgnoreCase);
            m_debugging = args.Contains("/debug", StringComparer.OrdinalIgnoreCase);
            m_rollBack = args.Contains("/rollback", StringComparer.OrdinalIgnoreCase);
            m_rollBackDisabled = args.Contains("/rollbackdisabled", StringComparer.OrdinalIgnoreCase);
            m_autoRollBack = args.Contains("/autorollback", StringComparer.OrdinalIgnoreCase);
            m_cleanup= args.Contains("/cleanup", StringComparer.OrdinalIgnoreCase);
            for (int argIndex = 0; argIndex < args.Length; argIndex++)
            {
                // Only arguments that name an existing file with an .xml extension, in any letter
                // case, are used as files.
                if (File.Exists(args[argIndex]) && Path.GetExtension(args[argIndex]).ToLower() == ".xml")
                {
                    // In rollback mode, an XML file that loads as a rollback log becomes the
                    // rollback file, and a later one replaces an earlier one. Only the first other
                    // XML file becomes the parameter file. Example: "/rollback log.xml", where
                    // log.xml is a valid log, sets the rollback file and leaves the parameter file
                    // at its default.
                    if (m_rollBack && isFileRollbackLog(args[argIndex]))
                    {
                        m_rollbackFilename = args[argIndex];
                    }
                    else if (m_parameterFileName == "")
                    {
                        m_parameterFileName = args[argIndex];
                    }
                }
            }
            if (m_parameterFileName == "")
            {
                // With no parameter file on the command line, MigrationParms.xml next to the
                // executable is used.
                m_parameterFileName = m_currentDirectory + "\\MigrationParms.xml";
            }
            // With none of /install, /rollback or /cleanup given, install is the mode, so an empty
            // command line installs. This includes a line with only /liveupdate.
            if (!m_install && !m_rollBack && !m_cleanup)
            {
                m_install = true;
            }
        }

        public bool DebuggingMode
        {
            get
            {
                return m_debugging;
            }
        }

        public string CurrentDirectory
        {
            get
            {
                return m_currentDirectory;
            }
        }

        public string ParameterFileName
        {
            get
            {
                return m_parameterFileName;
            }
        }

        public string LogFilename
        {
            get
            {
                // An empty name means the LogFilename option was absent or empty.
                if (m_logFilename == "")
                    return DefaultLogFilename;
                else
                    return m_logFilename;
            }
        }

        public bool ReplaceLogFile
        {
            get
            {
                return m_ReplaceLogfile;
            }
        }

        public string ExecutablePath
        {
            get
            {
                return m_executablePath;
            }
        }

        public string RollbackXmlFile
        {
            get
            {
                if (m_rollbackFilename == "")
                    return DefaultRollbackFilename;
                else
                    return m_rollbackFilename;
            }
        }

        public static string DefaultLogFilename 
        {
            get
            {
                // Path.GetTempPath ends with a separator, so the plain concatenation gives a path
                // below the user's temp folder.
                return Path.GetTempPath() + "SelnoTix\\PPS8\\MigrationTool\\MigrationTool.log";
            }
        }

        public static string DefaultRollbackFilename
        {
            get
            {
                return Path.GetTempPath() + "SelnoTix\\PPS8\\MigrationTool\\MigrationToolRollback.xml";
            }
        }

        public string[] Args
        {
            get
            {
                // A copy is returned, so callers cannot change the stored arguments.
                return m_args.ToArray();
            }
        }

        /// <summary>
        /// A file counts as a rollback log only when it deserializes. Any failure gives false, and
        /// the file can then still be chosen as the parameter file.
        /// </summary>
        private bool isFileRollbackLog(string filename)
        {
            try
            {
                FMigrationRollback.DeserializeFromXml(filename);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the argument as specified by the index.
        /// </summary>
        /// <param name="index">The index of the argument.</param>
        /// <returns>Returns the argument, or null when the index is out of range.</returns>
        public string GetArgument(int index)
        {
            // Indices below zero or past the end give null instead of throwing.
            return index < m_args.Count() && index > -1 ? m_args[index] : null;
        }

        public bool RollBack
        {
            get
            {
                return m_rollBack;
            }
        }

        public bool LiveUpdate
        {
            get
            {
                return m_liveUpdate;
            }
        }

        public bool RollBackEnabled
        {
            get
            {
                return !m_rollBackDisabled;
            }
        }

        public bool RollBackOnError
        {
            get
            {
                return m_autoRollBack;
            }
        }

        public string ExecutedSubscriptsFolder
        {
            get
            {
                return m_executedSubscriptFolder;
            }
        }

        public bool CleanUp
        {
            get
            {
                return m_cleanup;
            }
        }
        public bool Install
        {
            get
            {
                return m_install;
            }
        }

        internal void SetOptions(XmlNode options, FParameters parameters)
        {
            if (options == null)
                return;
            // Every option is assigned even when its element is missing. A missing Debug,
            // RollbackDisabled, AutoRollback or CleanUp option therefore sets that flag to false,
            // replacing the matching command-line switch.
            m_debugging = getOptionValueBool(options["Debug"], parameters, false);
            m_rollBackDisabled = getOptionValueBool(options["RollbackDisabled"], parameters, false);
            m_autoRollBack = getOptionValueBool(options["AutoRollback"], parameters, false);
            m_cleanup = getOptionValueBool(options["CleanUp"], parameters, false);
            m_logFilename = getOptionValueString(options["LogFilename"], parameters, "");
            m_ReplaceLogfile = getOptionValueBool(options["ReplaceLogFile"], parameters, true);
            m_rollbackFilename = getOptionValueString(options["RollbackFilename"], parameters, "");
            m_executedSubscriptFolder = getOptionValueString(options["ExecutedSubscriptsFolder"], parameters, "");
        }

        /// <summary>
        /// The Value attribute must exist and be non-empty. It goes through variable substitution,
        /// so an option value may refer to parameters.
        /// </summary>
        string getOptionValueString(XmlNode option, FParameters parameters, string defaultValue = "")
        {
            if (option != null && option.Attributes["Value"] != null && option.Attributes["Value"].Value != "")
                return parameters.ConvertVariablesToValues(option.Attributes["Value"].Value);
            return defaultValue;
        }

        bool getOptionValueBool(XmlNode option, FParameters parameters, bool defaultValue = false)
        {
            // bool.ToString gives "True" or "False", which lower-cases to match. Any value other
            // than "true" in any letter case, such as "yes" or "1", is false.
            return getOptionValueString(option, parameters, defaultValue.ToString()).ToLower() == "true";
        }

        void SetOption(XmlNode option, FParameters parameters, ref bool optionToSet)
        {
            if (option != null && option.Attributes["Value"] != null && option.Attributes["Value"].Value != "")
            {
                optionToSet = option.Attributes["Value"].Value.ToLower() == "true";
            }
        }
    }
}
