/*
 * Migration action that removes stale entries found under a registry key. It walks the key's
 * settings tree for subtrees whose date setting is older than a given number of days. For each one
 * it detaches the database named by the subtree's Name value, empties and deletes the related
 * folders under m_NavDirectory, deletes the registry subkey and re-reads the tree, until no stale
 * subtree is left. A final sweep deletes folders in m_NavDirectory that carry the prefix for
 * m_NavType and whose configuration key no longer exists. The installation's SQL role decides
 * whether databases are detached on a server or through a local user instance.
 */
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
using SelnoTix.Setup.MigrationTool.Common;
using System;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FXmlActionRemoveOldNav : FXmlAction
    {
        private FActionRegistry.RegistryRoot m_Root;
        private string m_Key;
        private string m_ValueName;
        private string m_CompareToValue;
        private string m_NavDirectory;
        private string m_NavType;
        const string REGROOT = @"Software\SelnoTix\PPS8\CurrentVersion\Common\InstallRoot";
        /// <summary>
        /// Read once from the installation settings under REGROOT; decides whether
        /// DetachServerDatabase or DetachLocalDatabase is used.
        /// </summary>
        private readonly SqlRole sqlRole;
        #region Constructor/Destructor

        public FXmlActionRemoveOldNav(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            sqlRole    = Utils.GetInstallationSqlRole(this, loader, REGROOT);
            m_Root = FActionRegistry.RootStringToEnum(GetParameterString("Root", false, null));
            m_Key = GetParameterString("Key", true, null);
            // m_ValueName names the date setting looked for in each subtree, and m_CompareToValue
            // gives the age in days; both are parsed only in isValueInTree.
            m_ValueName = GetParameterString("Name", true, null); 
            m_CompareToValue = GetParameterString("Value", true, null); 
            m_NavDirectory = GetParameterString("NavDirectory", true, null);
            m_NavType = GetParameterString("NavType", false, "NAV");
        }

        #endregion Constructor/Destructor

        #region Public methods

        protected override void ExecuteAction()
        {
            FRegistrySettings registryKey;
            try
            {
                MigrationHandler.Log.AddCompleted(String.Format("Remove old {0} - Starting", m_NavType));
                 // A missing key raises the settings exception caught below, which ends the action
                 // quietly.
                 registryKey = FActionRegistry.GetKeySettings(m_Root, m_Key, false, false);
            }
            catch (SolroTecException)
            {
                MigrationHandler.Log.AddCompleted(String.Format("Remove old {0} - Ended - if not found", m_NavType));
                return; //already removed or does not exists
            }

            FSettingsTree tree = (FSettingsTree)registryKey.GetAllSettings();
            string foundOnKey = "";
            string PNName = "";
            string CWNAVName = "";
            // The loop ends only because each pass deletes the registry key it found and re-reads
            // the tree at the end; that entry must be gone from the new tree, or it would be found
            // again.
            while (isValueInTree(tree, out PNName, out CWNAVName, out foundOnKey))
            {
                FAction action = null;
                string detachResult = "";
                // An empty Name value skips the database and its folder; the LegacyPath folder and
                // the registry key are still handled.
                if (PNName != "")
                {
                    string PNDirectory = Path.Combine(m_NavDirectory, PNName);
                    // When the folder is missing nothing is detached, but the entry's registry key
                    // is still deleted below.
                    if (Directory.Exists(PNDirectory))
                    {
                        switch (sqlRole)
                        {
                            case SqlRole.Server:
                                detachResult = DetachServerDatabase(PNName);
                                break;
                            case SqlRole.Client:
                                // The client role passes the full path of <name>.mdf as the
                                // database name, e.g. "D:\Nav\PN1\PN1.mdf" for Name "PN1" and
                                // directory "D:\Nav".
                                detachResult = DetachLocalDatabase(Path.Combine(PNDirectory, string.Concat(PNName, ".mdf")));
                                break;
                            default:
                                throw new NotSupportedException($"Unsupported sql role '{sqlRole}' configuration. Make sure all roles are defined in the static parameter list.");
                        }
                        // Detach failures are logged and do not stop the removal of the files and
                        // the folder.
                        if (detachResult != "")
                        {
                            MigrationHandler.Log.AddError("Error while detaching old nav " + PNName + ": " + detachResult);                            
                        }
                    
                        // The folder is deleted only when every file directly in it could be
                        // deleted; a file that cannot be deleted keeps the folder in place.
                        if (EmptyDirectory(PNDirectory))
                        {
                            action = new FActionDeleteDirectory(BackupPath, PNDirectory);
                            executeAction(action);
                        }
                    }
                }
                if (CWNAVName != "")
                {
                    string CWNAVDirectory = Path.Combine(m_NavDirectory, CWNAVName);
                    if (Directory.Exists(CWNAVDirectory) && EmptyDirectory(CWNAVDirectory))
                    {
                        action = new FActionDeleteDirectory(BackupPath, CWNAVDirectory);
                        executeAction(action);
                    }
                }
                // The registry entry is removed even when a folder could not be deleted.
                action = new FActionDeleteRegistryKey(m_Root, BackupPath, foundOnKey);
                executeAction(action);
                tree = (FSettingsTree)registryKey.GetAllSettings();
            } 
            
            /* The remaining Nav1 and Nav2 folders may contain files of subsequent old projects that can not be released.*/
            MigrationHandler.Log.AddCompleted(String.Format("Remove old {0} - Remove folders", m_NavType));
            // Folder names are compared in upper case. For NAV2, folders starting with "CWNAV" or
            // "PE" qualify; for NAV, folders starting with "PN". The rest of the name in lower
            // case is the project name, e.g. NAV2 and folder "CWNavAbc" give "abc". Any other
            // m_NavType matches no folder.
            foreach (string dir in Directory.GetDirectories(m_NavDirectory))
            {
                string directoryName = Path.GetFileName(dir).ToUpper();
                string projectName = "";
                if (m_NavType.Equals("NAV2") && directoryName.StartsWith("CWNAV"))
                {
                    projectName = directoryName.Substring(5).ToLower();
                }
                else if (m_NavType.Equals("NAV") && directoryName.StartsWith("PN"))
                {
                    projectName = directoryName.Substring(2).ToLower();
                }

                else if (m_NavType.Equals("NAV2") && directoryName.StartsWith("PE"))
                {
                    projectName = directoryName.Substring(2).ToLower();
                }

                if (projectName != "")
                {
                    try
                    {
                        string RegBase = @"Software\SelnoTix\PPS8\CurrentVersion\Common\Configuration\GIS\" + (m_NavType.Equals("NAV2") ? "NAV2" : "NAV") + "\\";
                        // Only the lookup's success matters; if the project's key under the NAV or
                        // NAV2 configuration branch is missing, the catch below deletes the folder
                        // once its files are gone.
                        FActionRegistry.GetKeySettings(FActionRegistry.RegistryRoot.HKLM, RegBase + projectName, false, false);
                    }
                    catch (SolroTecException)
                    {
                        //construction in the registry is gone for nav folder, remove folder
                        if (EmptyDirectory(dir))
                        {
                            FAction actionDir = new FActionDeleteDirectory(BackupPath, dir);
                            executeAction(actionDir);
                        }
                    }
                }
            }
            MigrationHandler.Log.AddCompleted(String.Format("Remove old {0} - Ended", m_NavType));
        }

        private string DetachLocalDatabase(string PNName)
        {
            string ConnectionString = "Data Source=.\\PPSClient;Initial Catalog=Master;Integrated Security=True;Connect Timeout=120;User Instance=True;";
            return Detach(ConnectionString, PNName);
        }

        private string DetachServerDatabase(string PNName)
        {
            // Server name, login and password are read from REGROOT in HKLM with "None" as the
            // fallback value, and are used for SQL Server login authentication rather than
            // integrated security.
            string sqlServer = FActionRegistry.GetValue(FActionRegistry.RegistryRoot.HKLM.ToString(), REGROOT, "SqlServerName", "None");
            string sqlUsername = FActionRegistry.GetValue(FActionRegistry.RegistryRoot.HKLM.ToString(), REGROOT, "SqlUserName", "None");
            string sqlPassword = FActionRegistry.GetValue(FActionRegistry.RegistryRoot.HKLM.ToString(), REGROOT, "SqlPassword", "None");
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            builder.DataSource = sqlServer ?? "";
            builder.InitialCatalog = "master";
            builder.UserID = sqlUsername ?? "";
            builder.Password = sqlPassword ?? "";
            string ConnectionString = builder.ConnectionString;
            return Detach(ConnectionString, PNName);
        }

        /// <summary>
        /// Deletes only the files directly in the folder and leaves subfolders alone. Returns true
        /// when every delete succeeded, including when there were no files; each failure is logged.
        /// </summary>
        private bool EmptyDirectory(string directory)
        {
            bool emptied = true;
            foreach (string file in Directory.GetFiles(directory))
            {
                try
                {
                    File.Delete(file);
                }
                catch (Exception ex)
                {
                    MigrationHandler.Log.AddError(String.Format("Error while removing old nav. Could not delete file '{0}'. Error: {1}", file, ex.Message));
                    emptied = false;
                }
            }
            return emptied;
        }

        /// <summary>
        /// Returns an empty string when the database is detached successfully.
        /// </summary>
        private string Detach(string connectionString, string DBName)
        {
            // Two levels of catch: a failure to connect counts as success, while a failure of the
            // commands is returned as its message unless that message contains "exist".
            try
            {
                // Closing brackets are doubled so the name stays inside the bracketed identifier,
                // e.g. "a]b" becomes "[a]]b]".
                string quotedName = (DBName ?? "").Replace("]", "]]");
                using (SqlConnection conn = new SqlConnection(connectionString))
                {
                    conn.Open();
                    try
                    {
                        // Single-user mode with immediate rollback ends other connections, and
                        // taking the database offline releases it, before sp_detach_db runs;
                        // 'true' is its skipchecks argument, which skips updating statistics.
                        SqlCommand cmd = new SqlCommand(String.Format("ALTER DATABASE [{0}] SET SINGLE_USER WITH ROLLBACK IMMEDIATE;", quotedName), conn);
                        cmd.ExecuteNonQuery();
                        cmd = new SqlCommand(String.Format("ALTER DATABASE [{0}] SET OFFLINE WITH ROLLBACK IMMEDIATE;", quotedName), conn);
                        cmd.ExecuteNonQuery();
                        cmd = new SqlCommand(String.Format("EXEC sp_detach_db [{0}], 'true';", quotedName), conn);
                        cmd.ExecuteNonQuery();

                        return "";
                    }
                    catch (Exception ex)
                    {
                        if (ex.Message.Contains("exist")) //already detached, not found is allright too
                            return "";
                        else
                            return ex.Message;
                    }
                }
            }
            catch (Exception)
            {
                return ""; //ignore errors from connection, nav database server does not exist, but folder and registry is still valid.
            }
        }

        /// <summary>
        /// Depth-first search for the first subtree whose date setting is older than the limit. A
        /// tree that has the setting is decided by it alone; its child trees are searched only when
        /// it lacks the setting. The out values describe the tree found and stay empty otherwise.
        /// </summary>
        private bool isValueInTree(FSettingsTree tree, out string PNName, out string CWNAVName, out string foundOnKey)
        {
            PNName = "";
            CWNAVName = "";
            foundOnKey = "";
            string compareSetting = tree.GetValue(m_ValueName, "");
            if (compareSetting != "")
            {
                DateTimeFormatInfo format = new DateTimeFormatInfo();
                format.ShortDatePattern = "yyyy.MM.dd";
                int daysToCompareTo;
                DateTime lastUse;
                try
                {
                    // Parsed with the short date pattern "yyyy.MM.dd"; a value that cannot be
                    // parsed throws and ends the whole action.
                    lastUse = Convert.ToDateTime(compareSetting, format); //should be in the format of yyyy.mm.dd
                }
                catch (Exception)
                {
                    throw new Exception(String.Format("Date '{0}' to compare to, has an invalid format. Format should be yyyy.mm.dd.", compareSetting));
                }
                try
                {
                    daysToCompareTo = Convert.ToInt32(m_CompareToValue);
                }
                catch (Exception)
                {
                    throw new Exception(String.Format("Numbers of days '{0}' has is not a valid integer.", m_CompareToValue));
                }
                // An entry is stale only when strictly older than the limit: with Value "30", an
                // entry last used 31 days ago is removed and one used 30 days ago is kept.
                if (DateTime.Today.AddDays(-daysToCompareTo) > lastUse)
                {
                    // Drops everything up to the first backslash of the tree's full name, e.g.
                    // "HKLM\Software\A" gives "Software\A", the form that FActionDeleteRegistryKey
                    // receives together with m_Root.
                    foundOnKey = tree.FullName.Substring(tree.FullName.IndexOf('\\') + 1);
                    PNName = tree.GetValue("Name", "");
                    CWNAVName = tree.GetValue("LegacyPath", "");
                    return true;
                }
                else
                {
                    return false;
                }
            }
            foreach (FSettingsItem item in tree.Items)
            {
                if (item is FSettingsTree subtree && isValueInTree(subtree, out PNName, out CWNAVName, out foundOnKey))
                {
                    return true;
                }
            }
            return false;
        }
        #endregion Public methods

        #region Properties

        public override string Type => GetType().ToString();

        #endregion Properties
    }
}
