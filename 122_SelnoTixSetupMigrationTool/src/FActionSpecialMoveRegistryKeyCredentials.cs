/*
 * Moves stored credential sets from one current-user registry key into numbered subkeys, either
 * under a per-user users key or under a machine-wide accounts key, depending on the MigrateItem
 * passed in. ExecuteActionCode reads the source tree once. When rollback is enabled, it first
 * exports both destination keys to two files derived from BackupName. It then scans nineteen
 * suffixed value groups and writes each complete group under a counter-numbered subkey. RollBack
 * relies on those export files: it deletes both destination keys entirely and reimports the files.
 */
namespace SelnoTix.Setup.MigrationTool
{
    using SelnoTix.Foundation.ConfigurationsFoundation;
    using Microsoft.Win32;
    using System;
    using System.IO;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing move credentials registrykey action
    /// </summary>
    public class FActionSpecialMoveRegistryKeyCredentials : FAction
    {
        /// <summary>
        /// When false, an account whose numbered subkey already exists under the accounts key is
        /// skipped; the users branch does not consult this flag.
        /// </summary>
        private bool m_overwrite;

        /// <summary>
        /// An empty string means the per-account directory value from the source is used; any other
        /// value replaces it for every account.
        /// </summary>
        private string m_accountPath;

        private const string destUserPath = @"Software\Selnotix\Users";

        private const string destAccountPath = @"Software\Selnotix\Accounts";

        private MigrateItem m_migrateItem;

        /// <summary>
        /// The destination name given to the base is empty; the base constructor computes
        /// BackupName through GetBackupName, so it ends in ".reg".
        /// </summary>
        public FActionSpecialMoveRegistryKeyCredentials(string migrationBackupPath, bool overwriteExistent, string accountPath, MigrateItem migrateItem)
            : base(migrationBackupPath, "")
        {
            m_overwrite = overwriteExistent;
            m_accountPath = accountPath;
            m_migrateItem = migrateItem;
        }

        /// <summary>
        /// Leaves every field at its default, BackupName included, so values must come from the
        /// property setters.
        /// </summary>
        public FActionSpecialMoveRegistryKeyCredentials()
        { }

        /// <summary>
        /// Gets the backupname
        /// </summary>
        /// <param name="guid">the migration guid</param>
        /// <returns>the backup name</returns>
        public override string GetBackupName(System.Guid guid)
        {
            return this.BackupPath + guid.ToString() + ".reg";
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            FSettingsTree tree = new FCurrentUserRegistrySettings("Software\\VB and VBA Program Settings\\PPS2CB\\Credentials", false, false).GetAllSettings();

            FRegistrySettings accountDest = new FLocalMachineRegistrySettings(destAccountPath, false, false, RegistryView.Default);
            FRegistrySettings userDest = new FCurrentUserRegistrySettings(destUserPath, false, false);

            if (parent.RollbackLog.Enabled)
            {
                // The backup folder is created here because the exports write their files into it
                // directly.
                Directory.CreateDirectory(Path.GetDirectoryName(accountBackup));
                accountDest.ExportToFile(accountBackup);
                userDest.ExportToFile(userBackup);
            }

            // The empty first entry matches the unsuffixed value names, for example "Username",
            // followed by "UsernameSecond" and so on, for nineteen groups in all.
            string[] accounts = new string[] { "", "Second", "Third", "Fourth", "Fifth", "Sixth", "Seventh", "Eighth", "Ninth", "Tenth", "Eleventh", "Twelfth", "Thirteenth", "Fourteenth", "Fifteenth", "Sixteenth", "Seventeenth", "Eighteenth", "Nineteenth" };
            int count = 0;

            foreach (string account in accounts)
            {
                // A group is migrated only if all four of its values exist.
                if (
                    tree.FindData("Username" + account, true) != null
                    &&
                    tree.FindData("Password" + account, true) != null
                    &&
                    tree.FindData("PPSDir" + account, true) != null
                    &&
                    tree.FindData("PPSName" + account, true) != null
                    )
                {
                    // count rises for every complete group before the path and username checks, so
                    // subkey numbers follow source order even when a group is skipped: if the
                    // second complete group has an empty path, the third lands under subkey 3 and
                    // no subkey 2 is written.
                    count++;
                    string username = tree.GetValue("Username" + account, "");
                    string password = tree.GetValue("Password" + account, "");
                    string path = m_accountPath == "" ? tree.GetValue("PPSDir" + account, "") : m_accountPath;

                    if (path != "")
                    {
                        switch (m_migrateItem)
                        {
                            case MigrateItem.Users:
                                {
                                    // Opened with forcing, so the numbered subkey is created if it
                                    // is absent.
                                    userDest = new FCurrentUserRegistrySettings(destUserPath + @"\" + count.ToString(), true, true);

                                    FSettingsTree destUser = userDest.GetAllSettings();

                                    FSettingsLeaf leaf = new FSettingsLeaf("CurrentAccount", count.ToString(), destUser);
                                    leaf.ValueKind = RegistryValueKind.String;
                                    userDest.WriteSettings(leaf);

                                    leaf = new FSettingsLeaf("Password", password, destUser);
                                    leaf.ValueKind = RegistryValueKind.String;
                                    userDest.WriteSettings(leaf);

                                    leaf = new FSettingsLeaf("UserName", username, destUser);
                                    leaf.ValueKind = RegistryValueKind.String;
                                    userDest.WriteSettings(leaf);
                                    break;
                                }
                            case MigrateItem.Accounts:
                                {
                                    string accountName = tree.GetValue("PPSName" + account, "");
                                    string icaoId = "";
                                    try
                                    {
                                        // Substring throws when username has fewer than three
                                        // characters; that account is logged as an error and is
                                        // not migrated.
                                        icaoId = username.Substring(0, 3);
                                    }
                                    catch (Exception ex)
                                    {
                                        parent.Log.AddError(string.Format("Registrysetting for account '{0}' could not be migrated. Error: {1}", username, ex.Message));
                                        // continue leaves the switch and moves on to the next
                                        // foreach iteration.
                                        continue;
                                    }
                                    if (!m_overwrite)
                                    {
                                        try
                                        {
                                            // Opening without forcing succeeds only for an
                                            // existing key, so reaching continue means the subkey
                                            // exists and is left as it is; the SolroTecException
                                            // raised for a missing key falls through to the
                                            // writing code.
                                            new FLocalMachineRegistrySettings(destAccountPath + @"\" + count.ToString(), false, false, RegistryView.Default);
                                            continue;
                                        }
                                        catch (Foundation.ConfigurationsFoundation.Exceptions.SolroTecException)
                                        {
                                        }
                                    }
                                    accountDest = new FLocalMachineRegistrySettings(destAccountPath + @"\" + count.ToString(), true, true, RegistryView.Default);

                                    FSettingsTree dest = accountDest.GetAllSettings();

                                    FSettingsLeaf leaf = new FSettingsLeaf("ICAO_ID", icaoId, dest);
                                    leaf.ValueKind = RegistryValueKind.String;
                                    accountDest.WriteSettings(leaf);

                                    leaf = new FSettingsLeaf("Name", accountName, dest);
                                    leaf.ValueKind = RegistryValueKind.String;
                                    accountDest.WriteSettings(leaf);

                                    leaf = new FSettingsLeaf("Path", path, dest);
                                    leaf.ValueKind = RegistryValueKind.String;
                                    accountDest.WriteSettings(leaf);
                                    break;
                                }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Makes a rollback to before the action was completed, and overrides what has been set
        /// </summary>
        public override void RollBack()
        {
            // Deletes the whole destination keys, including entries this action did not write,
            // before restoring the exported state.
            new FLocalMachineRegistrySettings(destAccountPath, false, true, RegistryView.Default).DeleteSettings();
            new FCurrentUserRegistrySettings(destUserPath, false, true).DeleteSettings();

            FRegistrySettings.ImportFromFile(accountBackup);
            FRegistrySettings.ImportFromFile(userBackup);
        }

        /// <summary>
        /// Inserts the suffix before the last four characters, which are the ".reg" extension:
        /// "C:\bk\x.reg" becomes "C:\bk\x_accounts.reg".
        /// </summary>
        private string accountBackup { get { return BackupName.Insert(BackupName.Length - 4, "_accounts"); } }

        private string userBackup { get { return BackupName.Insert(BackupName.Length - 4, "_users"); } }

        /// <summary>
        /// Gives information about the actions
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Any MigrateItem other than Users is reported as an account migration.
            return m_migrateItem == MigrateItem.Users ? "Registry user settings migrated" : "Registry account settings migrated";
        }
    }
}
