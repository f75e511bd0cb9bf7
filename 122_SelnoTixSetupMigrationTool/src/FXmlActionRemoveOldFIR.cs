/*
 * Deletes outdated version entries listed as subkeys of a configured registry key, along with
 * their database folders, with folders matched by a prefix that defaults to "PF". ExecuteAction
 * builds the version list through GetRegistryEntriesToDelete, which validates every subkey and
 * lets GetEntriesToDelete keep the newest current version and any future one out of the deletion
 * set. Each remaining version has its database detached according to the installation's SQL role,
 * its folder's files deleted, and its folder and registry key removed. A final sweep removes
 * prefixed folders in the data directory whose names no longer match a registry subkey.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Xml;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Setup.MigrationTool.Common;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// FXmlActionRemoveOldFIR implementation
    /// </summary>
    public class FXmlActionRemoveOldFIR : FXmlAction
    {
        /// <summary>
        /// Registry root for reading the version list and deleting version keys.
        /// </summary>
        private readonly FActionRegistry.RegistryRoot root;
        /// <summary>
        /// Registry value name in each version subkey that holds its start date.
        /// </summary>
        private readonly string from;
        /// <summary>
        /// Registry value name in each version subkey that holds its end date.
        /// </summary>
        private readonly string to;
        /// <summary>
        /// Key whose child keys each describe one version; folder-derived names are also looked up
        /// beneath it.
        /// </summary>
        private readonly string key;
        /// <summary>
        /// Directory containing one subfolder per version database, named after the version's Name
        /// value.
        /// </summary>
        private readonly string dataDirectory;
        /// <summary>
        /// Prefix that an upper-cased folder name must start with to be swept.
        /// </summary>
        private readonly string folderPrefix;
        /// <summary>
        /// Selects the server or local detach path in ExecuteAction.
        /// </summary>
        private readonly SqlRole sqlRole;
        /// <summary>
        /// HKLM key used to resolve the SQL role and to read the server connection settings.
        /// </summary>
        private const string regRoot = "Software\\SelnoTix\\PPS8\\CurrentVersion\\Common\\InstallRoot";

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parent">Migration Handler is the Parent for all actions.</param>
        /// <param name="loader">Migration Loader Reference</param>
        /// <param name="actionParms">The XML node reference, for where to processor is.</param>
        /// <param name="defaultValues">Default parameter values</param>
        /// <param name="isDefaultAction">Is this a default action, FALSE for a user action.</param>
        public FXmlActionRemoveOldFIR(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms,
                                        FXmlAction defaultValues, bool isDefaultAction) :
            base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            // Resolved once at construction, so a later role change is not seen by ExecuteAction.
            sqlRole = Utils.GetInstallationSqlRole(this, loader, regRoot);
            // No default is supplied for Root; the string is converted to the registry root enum.
            root = FActionRegistry.RootStringToEnum(GetParameterString("Root", false, null));
            key = GetParameterString("Key", true, null);
            from = GetParameterString("From", true, null);
            to = GetParameterString("To", true, null);
            // The sweep uses "PF" when no FolderPrefix parameter is given.
            folderPrefix = GetParameterString("FolderPrefix", true, "PF");
            dataDirectory = GetParameterString("Directory", true, null);
        }

        /// <summary>
        /// Execute the actions needed to run the action.
        /// </summary>
        protected override void ExecuteAction()
        {
            FRegistrySettings settings;
            try
            {
                MigrationHandler.Log.AddCompleted($"Remove old FIR - Starting");
                // If the key is absent, the exception handled below ends the action before
                // anything is touched.
                settings = FActionRegistry.GetKeySettings(root, key, false, false);
            }
            catch (SelnoTix.Foundation.ConfigurationsFoundation.Exceptions.SolroTecException)
            {
                MigrationHandler.Log.AddCompleted($"Remove old FIR - Ended - Registry key '{key}' not found, action exiting...");
                return;
            }

            // Uses the current local time. A malformed subkey throws here, so nothing is detached
            // or deleted.
            var entriesToDelete = GetRegistryEntriesToDelete(settings.GetAllSettings(), DateTime.Now, from, to);

            foreach (var entry in entriesToDelete)
            {
                string databaseName = entry.Item1;
                string registryKey = entry.Item2;
                // The version's Name value (Item1) serves as both the folder name and the database
                // name.
                string dbDir = Path.Combine(dataDirectory, databaseName);
                // A missing folder skips the detach and file cleanup, but the registry key is
                // still deleted below.
                if (Directory.Exists(dbDir))
                {
                    string error = "";
                    switch (sqlRole)
                    {
                        case SqlRole.Server:
                            // Server role: the bare database name is detached with credentials
                            // from HKLM.
                            error = DetachServerDatabase(databaseName);
                            break;
                        case SqlRole.Client:
                            // Client role: the .mdf file's full path inside the folder is passed
                            // as the database name.
                            error = DetachLocalDatabase(Path.Combine(dbDir, databaseName + ".mdf"));
                            break;
                        default:
                            throw new NotSupportedException($"Unsupported sql role '{sqlRole}' configuration. " +
                                                            "Make sure all roles are defined in the static parameter list.");
                    }

                    // An empty string means success or an ignored error; anything else is logged,
                    // and cleanup proceeds regardless.
                    if (error != "")
                    {
                        MigrationHandler.Log.AddError($"Error while detaching database " + databaseName + ": " + error);
                    }

                    // The folder is removed only if all its files were deleted.
                    if (EmptyDirectory(dbDir))
                    {
                        executeAction(new FActionDeleteDirectory(BackupPath, dbDir));
                    }
                }

                // The registry key is deleted for every selected entry, regardless of the outcome
                // above.
                executeAction(new FActionDeleteRegistryKey(root, BackupPath, registryKey));
            }

            MigrationHandler.Log.AddCompleted($"Remove old FIR - Remove folders");
            // Final sweep over the data directory's immediate subfolders, including those left by
            // the first loop.
            foreach (string directory in Directory.GetDirectories(dataDirectory))
            {
                string dirName = Path.GetFileName(directory);
                if (string.IsNullOrWhiteSpace(dirName))
                {
                    continue;
                }

                // Only the folder name is upper-cased; an upper-case prefix is required for a
                // match.
                dirName = dirName.ToUpper();

                string entryValue = "";
                if (dirName.StartsWith(folderPrefix))
                {
                    // Example: "PFxyz9" with prefix "PF" yields "xyz9" as the subkey name to
                    // check.
                    entryValue = dirName.Substring(folderPrefix.Length).ToLower();
                }

                // Skips folders lacking the prefix and a folder named exactly the prefix.
                if (string.IsNullOrWhiteSpace(entryValue))
                {
                    continue;
                }

                try
                {
                    // If the lookup succeeds, the folder belongs to a registered version and is
                    // kept. The lookup uses the configured Root.
                    FActionRegistry.GetKeySettings(root,
                                                   key + "\\" + entryValue, false, false);
                }
                catch (SelnoTix.Foundation.ConfigurationsFoundation.Exceptions.SolroTecException)
                {
                    // The folder stays when any of its files resisted deletion.
                    if (!EmptyDirectory(directory))
                    {
                        continue;
                    }

                    executeAction(new FActionDeleteDirectory(BackupPath, directory));
                }
            }

            MigrationHandler.Log.AddCompleted($"Remove old FIR - Ended");
        }

        /// <summary>
        /// Uses a local user-instance connection with Windows authentication and a 120-second
        /// connect timeout.
        /// </summary>
        private static string DetachLocalDatabase(string name)
        {
            return Detach(@"Data Source=.\PPSClient;Initial Catalog=Master;Integrated Security=True;Connect Timeout=120;User Instance=True;", name);
        }

        private static string DetachServerDatabase(string name)
        {
            // The three connection values are read from HKLM under regRoot, each defaulting to
            // "None".
            string serverName = FActionRegistry.GetValue(FActionRegistry.RegistryRoot.HKLM.ToString(), regRoot,
                                                          "SqlServerName", "None");
            string username = FActionRegistry.GetValue(FActionRegistry.RegistryRoot.HKLM.ToString(), regRoot,
                                                        "SqlUserName", "None");
            string password = FActionRegistry.GetValue(FActionRegistry.RegistryRoot.HKLM.ToString(), regRoot,
                                                        "SqlPassword", "None");
            // Connects to master with SQL authentication.
            return Detach($"Server={serverName};Database=master;User Id={username};Password={password}", name);
        }

        /// <summary>
        /// Deletes the top-level files only, leaving subfolders alone. Returns false if any file
        /// could not be deleted, true otherwise, including when there are no files. Each failure is
        /// logged and the loop continues.
        /// </summary>
        private bool EmptyDirectory(string directory)
        {
            bool res = true;
            var files = Directory.GetFiles(directory);
            foreach (var file in files)
            {
                try
                {
                    File.Delete(file);
                }
                catch (Exception e)
                {
                    MigrationHandler.Log.AddError($"Error while removing files. Could not delete file '{file}'. " +
                                                  $"Error: {e.Message}");
                    res = false;
                }
            }
            
            return res;
        }
        
        /// <summary>
        /// Yields "" on success or an error text otherwise. Brackets quote the name, with "]"
        /// doubled, so "x]y" becomes [x]]y].
        /// </summary>
        private static string Detach(string connectionString, string dbName)
        {
            string quotedName = (dbName ?? "").Replace("]", "]]");
            try
            {
                using (var connection = new SqlConnection(connectionString))
                {
                    connection.Open();
                    try
                    {
                        // Switching to single-user mode with immediate rollback ends other
                        // sessions that would block the later steps.
                        using (var singleUserCommand = new SqlCommand(
                            $"ALTER DATABASE [{quotedName}] SET SINGLE_USER WITH ROLLBACK IMMEDIATE;", connection))
                        {
                            singleUserCommand.ExecuteNonQuery();
                        }
                        // The database is set offline ahead of the detach.
                        using (var offlineCommand = new SqlCommand(
                            $"ALTER DATABASE [{quotedName}] SET OFFLINE WITH ROLLBACK IMMEDIATE;", connection))
                        {
                            offlineCommand.ExecuteNonQuery();
                        }
                        // 'true' is sp_detach_db's skipchecks argument, so statistics are not
                        // updated before the detach.
                        using (var command = new SqlCommand($"EXEC sp_detach_db [{quotedName}], 'true';", connection))
                        {
                            command.ExecuteNonQuery();
                        }
                        return "";
                    }
                    catch (Exception e)
                    {
                        // An error message containing "exist", such as one for an absent database,
                        // is treated as success.
                        return e.Message.Contains("exist") ? "" : e.Message;
                    }
                }
            }
            catch (Exception)
            {
                // Errors such as a failed connection open also return "", so the caller logs no
                // error.
                return "";
            }
        }

        /// <summary>
        /// Compute the entries which should be deleted.
        /// </summary>
        /// <param name="allEntries">List of all entries: Name, registry key, valid from, valid to</param>
        /// <param name="baseDateTime">Base date-time</param>
        public static List<Tuple<string, string, DateTime, DateTime>> GetEntriesToDelete(
            List<Tuple<string, string, DateTime, DateTime>> allEntries, DateTime baseDateTime)
        {
            // Copies the input so the caller's list stays unchanged.
            var result = new List<Tuple<string, string, DateTime, DateTime>>(allEntries);
            // Selects entries whose inclusive start-to-end range contains the base time, then
            // groups them by start date in descending order. The first group holds the
            // latest-starting current entries.
            var firstGroup = allEntries.Where(x => baseDateTime >= x.Item3 && baseDateTime <= x.Item4)
                                       .OrderByDescending(x => x.Item3).GroupBy(x => x.Item3)
                                       .FirstOrDefault();
            
            // If theres no current version, delete nothing, as the software will not function without it.
            if (firstGroup != null)
            {
                // Drops from the result every entry sharing a Name with that group, and every
                // entry whose start lies after the base time. Example at day 10: P runs days 2–30,
                // Q days 8–30, R starts day 12, S runs days 0–4. The newest current group is Q and
                // R is in the future, so P and S remain for deletion.
                result.RemoveAll(y => firstGroup.ToList().Any(x => x.Item1 == y.Item1) || y.Item3 > baseDateTime);
            }
            else
            {
                // An empty input list also lands here and returns nothing.
                result.Clear();
            }

            return result;
        }

        /// <summary>
        /// Maps each child key to a (Name, key path, start, end) tuple and passes the list to
        /// GetEntriesToDelete. A single bad child key throws and stops the whole action.
        /// </summary>
        private static IEnumerable<Tuple<string, string, DateTime, DateTime>> GetRegistryEntriesToDelete(
            FSettingsTree tree, DateTime baseDateTime, string validFromName, string validToName)
        {
            var entries = new List<Tuple<string, string, DateTime, DateTime>>();
            
            // Values stored directly on the key are not versions and are skipped.
            foreach (var item in tree.Items.Where(item => item is FSettingsTree))
            {
                var subTree = (FSettingsTree)item;
                string entryName = subTree.GetValue("Name", "");
                // Removes characters up to the position of the parent's first backslash, dropping
                // the first path segment. When the parent name has no backslash, the index is -1
                // and the full name is kept.
                string fullEntryKey = subTree.FullName.Substring(tree.FullName.IndexOf('\\') + 1);
                string validFromValue = subTree.GetValue(validFromName, "");
                string validToValue = subTree.GetValue(validToName, "");


                if (string.IsNullOrWhiteSpace(fullEntryKey))
                {
                    throw new Exception($"The registry key for '{item.Name}' could not be extracted.");
                }

                if (string.IsNullOrWhiteSpace(entryName))
                {
                    throw new Exception($"The registry key '{fullEntryKey}\\Name' cannot be empty.");
                }

                // TryParse uses current-culture rules, so dates in forms other than yyyy-MM-dd may
                // also parse.
                if (!DateTime.TryParse(validFromValue, out var validFromDateTime))
                {
                    throw new Exception($"The registry key '{fullEntryKey}\\{validFromName}' has an invalid date " +
                                        $"value = '{validFromValue}'. Format should be yyyy-MM-dd.");
                }

                if (!DateTime.TryParse(validToValue, out var validToDateTime))
                {
                    throw new Exception($"The registry key '{fullEntryKey}\\{validToName}' has an invalid date " +
                                        $"value = '{validToValue}'. Format should be yyyy-MM-dd.");
                }
                
                entries.Add(new Tuple<string, string, DateTime, DateTime>(entryName, fullEntryKey,
                                                                          validFromDateTime,
                                                                          validToDateTime));
            }

            return GetEntriesToDelete(entries, baseDateTime);
        }

        /// <summary>
        /// Type name of the action.
        /// </summary>
        public override string Type => GetType().ToString();
    }
}
