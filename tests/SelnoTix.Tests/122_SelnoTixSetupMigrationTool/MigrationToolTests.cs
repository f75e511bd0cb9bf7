/*
 * Runs the built migration tool as a separate process on XML scripts and checks its exit code and
 * the files, registry keys, SQL data and log it leaves behind. Each test writes its scripts into
 * its own temp folder: xUnit creates a new class instance per test, so the constructor and the
 * folder field give each test a fresh tree, and Dispose removes that folder and the registry keys.
 * Script and Action build the script text, Run and RunProgram start the tool and wait for it, and
 * Log reads the log file that Script points the tool at. The Installation collection keeps these
 * tests from running in parallel with the other tests that use it.
 */
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.SqlServerStandIn;
using Xunit;

namespace SelnoTix.Tests.SetupMigrationTool
{
    /// <summary>
    /// Runs the migration tool's program on scripts written into a folder of each test's own.
    /// </summary>
    [Collection(Installation.Collection)]
    public class MigrationToolTests : IDisposable
    {
        /// <summary>
        /// Tests write this key under HKCU and HKLM, so Dispose deletes it from both hives.
        /// </summary>
        private const string TestKey = @"Software\SelnoTix\MigrationToolTest";
        /// <summary>
        /// Holds the SQL server name and login that the RemoveOldNav action reads; Dispose removes
        /// the whole PPS8 tree above it.
        /// </summary>
        private const string InstallRoot = @"Software\SelnoTix\PPS8\CurrentVersion\Common\InstallRoot";
        /// <summary>
        /// The "N" format gives 32 hex digits without dashes, so each test instance gets an unused
        /// folder under p122 in the temp path.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "p122", Guid.NewGuid().ToString("N"));

        public MigrationToolTests()
        {
            // One call creates src and src/sub; the two files give the copy tests known contents
            // ("alpha", "beta") to compare after copying.
            Directory.CreateDirectory(Path.Combine(folder, "src", "sub"));
            File.WriteAllText(Path.Combine(folder, "src", "a.txt"), "alpha");
            File.WriteAllText(Path.Combine(folder, "src", "sub", "b.txt"), "beta");
        }

        public void Dispose()
        {
            // With false, DeleteSubKeyTree does not throw when the key is missing, so Dispose
            // works whichever keys a test created.
            Registry.CurrentUser.DeleteSubKeyTree(TestKey, false);
            Registry.LocalMachine.DeleteSubKeyTree(TestKey, false);
            Registry.LocalMachine.DeleteSubKeyTree(@"Software\SelnoTix\PPS8", false);
            // The recursive delete also removes the log, rollback file and every copy the tool
            // wrote into the folder.
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Joins the test folder with the given names, e.g. In("dst", "sub", "b.txt") gives
        /// folder/dst/sub/b.txt; with no names it returns the folder itself.
        /// </summary>
        private string In(params string[] names) => Path.Combine(new[] { folder }.Concat(names).ToArray());

        private string Script(string name, string parameters, string actions)
        {
            // The options send the log, the rollback file and the executed-subscripts folder into
            // the test folder, so Log and a later /rollback run find them there; parameters and
            // actions are pasted in raw, so callers must give XML-escaped text, such as &amp; in a
            // URL.
            string script = In(name);
            File.WriteAllText(script, "<Migration><Options><LogFilename Value=\"" + In("migration.log") + "\"/><ReplaceLogFile Value=\"false\"/>" +
                "<RollbackFilename Value=\"" + In("rollback.xml") + "\"/><ExecutedSubscriptsFolder Value=\"" + In("executed") + "\"/></Options>" +
                "<Parameters>" + parameters + "</Parameters><MigrationActions>" + actions + "</MigrationActions></Migration>");
            return script;
        }

        private static string Action(string type, params string[] nameValues)
        {
            return "<Action Type=\"" + type + "\">" + string.Concat(Enumerable.Range(0, nameValues.Length / 2)
                .Select(i => "<Parameter Name=\"" + nameValues[2 * i] + "\" Value=\"" + nameValues[2 * i + 1] + "\"/>")) + "</Action>";
        }

        /// <summary>
        /// The tool's Debug build output for net48 under the repository root;
        /// LiveUpdateFetchesChangedPackages copies this whole folder.
        /// </summary>
        private static string Program => Path.Combine(StandIn.RepoRoot, "122_SelnoTixSetupMigrationTool", "src", "bin", "Debug", "net48", "SelnoTixSetupMigrationTool.exe");

        /// <summary>The program, as the installer starts it; its exit code.</summary>
        private int Run(params string[] args) => RunProgram(Program, args);

        private int RunProgram(string exe, params string[] args)
        {
            // Starts the exe through mono and wraps the path and each argument in double quotes,
            // so arguments with spaces stay whole; an argument that itself holds a quote would
            // split.
            var start = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", args.Select(a => "\"" + a + "\"")))
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            // Set on this start info only, so the MONO_IOMAP option applies to the child process
            // and not to the test process.
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process program = Process.Start(start))
            {
                // Both streams are read asynchronously before WaitForExit, so a child that fills
                // one pipe cannot block while the test waits; the text read is not used.
                var output = program.StandardOutput.ReadToEndAsync();
                var errors = program.StandardError.ReadToEndAsync();
                program.WaitForExit();
                output.Wait();
                errors.Wait();
                // The exit code is read inside the using block, before the Process object is
                // disposed.
                return program.ExitCode;
            }
        }

        /// <summary>
        /// Reads the log file that Script configured; throws if the tool wrote none.
        /// </summary>
        private string Log => File.ReadAllText(In("migration.log"));

        // Parameters from the command line, the script, the registry and a
        // condition; file actions in order (behind a mutex and a file lock), one skipped by its condition; each
        // step logged and kept for rollback. The rollback run undoes them from that log.
        [Fact]
        public void InstallRunsFileActionsAndRollbackUndoesThem()
        {
            // old/x.log is the file the DeleteFiles wildcard removes and the rollback must bring
            // back; ren is the folder to rename; setup.lock is the file that the rename action
            // locks and unlocks.
            Directory.CreateDirectory(In("old"));
            File.WriteAllText(In("old", "x.log"), "old log");
            Directory.CreateDirectory(In("ren"));
            File.WriteAllText(In("setup.lock"), "");
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(TestKey))
                key.SetValue("Seen", "no");
            // Trace: @Root is the folder, @Target becomes folder/dst, @Edition takes "Pro" from
            // the command line (ArgsIndex 2, as the fresh-Pro.txt assertion shows), and @Kind
            // becomes "fresh-Pro". The Replace puts a Condition before the first Parameter of the
            // last action; @Kind is not "again", so that copy is skipped and "never" is not
            // created.
            string script = Script("install.xml",
                "<ProgramCall><CallParm Name=\"@Edition\" ArgsIndex=\"2\"/></ProgramCall>" +
                "<Static><StaticParm Name=\"@Root\" Value=\"" + folder + "\"/><StaticParm Name=\"@Target\" Value=\"@Root/dst\"/></Static>" +
                "<Registry><RegistryParm Name=\"@Seen\" Root=\"HKCU\" Key=\"" + TestKey + "\" ValueName=\"Seen\" ValueDefault=\"yes\"/></Registry>" +
                "<Conditional><ConditionParm Name=\"@Kind\" Arg1=\"@Seen\" Arg2=\"no\" Condition=\"Equal\" TrueValue=\"fresh-@Edition\" FalseValue=\"again\"/></Conditional>",
                Action("CopyFolders", "FromFolder", "@Root/src", "ToFolder", "@Target", "MutexLock", "MigrationToolTest", "MutexUnlock", "MigrationToolTest") +
                Action("CopyFiles", "FromFilename", "@Root/src/a.txt", "ToDirectory", "@Target", "ToFilename", "@Kind.txt") +
                Action("DeleteFiles", "Filename", "@Root/old/*.log") +
                Action("RenameFolder", "FromName", "@Root/ren", "ToName", "@Root/renamed", "FileLock", "@Root/setup.lock", "FileUnlock", "@Root/setup.lock") +
                Action("CopyFiles", "FromFilename", "@Root/src/a.txt", "ToDirectory", "@Root/never").Replace("<Parameter", "<Condition Arg1=\"@Kind\" Arg2=\"again\" Condition=\"Equal\"/><Parameter"));

            Assert.Equal(0, Run(script, "Pro"));
            Assert.Equal("beta", File.ReadAllText(In("dst", "sub", "b.txt")));
            Assert.Equal("alpha", File.ReadAllText(In("dst", "fresh-Pro.txt")));
            Assert.False(File.Exists(In("old", "x.log")));
            Assert.True(Directory.Exists(In("renamed")));
            Assert.False(Directory.Exists(In("never")));
            Assert.Contains("is skipped as the condition for executing is not met", Log);
            Assert.Contains("Install completed", Log);

            // The rollback run takes only the rollback file written by the install and undoes the
            // copy, the delete and the rename.
            Assert.Equal(0, Run("/rollback", In("rollback.xml")));
            // a.txt got into dst through CopyFolders, the first action.
            Assert.False(File.Exists(In("dst", "a.txt")));
            Assert.Equal("old log", File.ReadAllText(In("old", "x.log")));
            Assert.True(Directory.Exists(In("ren")));
        }

        // A failing action stops the install with its error; what ran before stays in the
        // rollback log, which a /rollback run undoes. A missing script fails the start.
        [Fact]
        public void FailedInstallStopsAndIsRolledBack()
        {
            // The copy succeeds; the rename fails because folder/missing was never created.
            string script = Script("failing.xml", "",
                Action("CopyFiles", "FromFilename", folder + "/src/a.txt", "ToDirectory", folder + "/dst") +
                Action("RenameFolder", "FromName", folder + "/missing", "ToName", folder + "/other"));
            Assert.NotEqual(0, Run(script));
            // Without AutoRollback the earlier copy stays until a /rollback run is made.
            Assert.True(File.Exists(In("dst", "a.txt")));
            Assert.Contains("Folder '" + folder + "/missing' is not found and can not be renamed.", Log);
            Assert.Equal(0, Run("/rollback", In("rollback.xml")));
            Assert.False(File.Exists(In("dst", "a.txt")));
            // none.xml is never written, so the tool fails before it runs any action.
            Assert.NotEqual(0, Run(In("none.xml")));
        }

        // With the AutoRollback option the failing install undoes at once what ran before.
        [Fact]
        public void FailedInstallIsRolledBackWithAutoRollback()
        {
            string script = Script("failing.xml", "",
                Action("CopyFiles", "FromFilename", folder + "/src/a.txt", "ToDirectory", folder + "/dst") +
                Action("RenameFolder", "FromName", folder + "/missing", "ToName", folder + "/other"));
            // The option is added by rewriting the Options element in the file Script already
            // wrote.
            File.WriteAllText(script, File.ReadAllText(script).Replace("<Options>", "<Options><AutoRollback Value=\"true\"/>"));
            Assert.NotEqual(0, Run(script));
            Assert.False(File.Exists(In("dst", "a.txt")));
            Assert.Contains("Rollback completed", Log);
        }

        // An action of a type the tool does not know, marked to be ignored, is passed over
        // and the actions after it run.
        [Fact]
        public void IgnoredUnknownActionIsPassedOver()
        {
            // IgnoreUnknownAction is given as a parameter of the unknown action itself.
            string script = Script("unknown.xml", "",
                Action("NoSuchAction", "IgnoreUnknownAction", "true") +
                Action("CopyFiles", "FromFilename", folder + "/src/a.txt", "ToDirectory", folder + "/dst"));
            Assert.Equal(0, Run(script));
            Assert.True(File.Exists(In("dst", "a.txt")));
            Assert.Contains("NoSuchAction' was ignored.", Log);
        }

        // A password-protected archive is unzipped with its password, the CRC check on as by default.
        [Fact]
        public void PasswordProtectedArchiveIsUnzipped()
        {
            // Setting Password on the ZipOutputStream encrypts the entries; disposing it finishes
            // the archive before the tool reads it.
            using (var zip = new ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(In("pack.zip"))) { Password = "secret" })
            {
                zip.PutNextEntry(new ICSharpCode.SharpZipLib.Zip.ZipEntry("c.txt"));
                var bytes = System.Text.Encoding.ASCII.GetBytes("gamma");
                zip.Write(bytes, 0, bytes.Length);
            }
            // The action's Password parameter must match the one used to write the archive, or the
            // entry cannot be read.
            string script = Script("unzip.xml", "", Action("UnzipFiles", "FromFilename", In("pack.zip"), "ToDirectory", In("dst"), "Password", "secret"));
            Assert.Equal(0, Run(script));
            Assert.Equal("gamma", File.ReadAllText(In("dst", "c.txt")));
        }

        // Registry values, copies and removals in HKCU/HKLM; the old crew-briefing
        // credentials move to the installed accounts and users.
        [Fact]
        public void RegistryActionsAndCredentialMove()
        {
            // Trace: From gets Server=db1, Old gets a LastUsed value more than 30 days back, From
            // is copied to To, then DeleteRegistryKey searches under TestKey for subkeys whose
            // LastUsed is older than 30 days. Only Old has a LastUsed value, so only Old goes;
            // From and To stay.
            string script = Script("registry.xml", "",
                Action("CreateRegistryValue", "Root", "HKLM", "Key", TestKey + @"\From", "Name", "Server", "Value", "db1") +
                Action("CreateRegistryValue", "Root", "HKLM", "Key", TestKey + @"\Old", "Name", "LastUsed", "Value", "2001.01.31") +
                Action("CopyRegistryKey", "Root", "HKLM", "FromKey", TestKey + @"\From", "ToKey", TestKey + @"\To") +
                Action("DeleteRegistryKey", "Root", "HKLM", "Key", TestKey, "Name", "LastUsed", "Value", "30", "CompareType", "OlderThanDays", "SearchSubkeys", "true"));
            Assert.Equal(0, Run(script));
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(TestKey + @"\To"))
                Assert.Equal("db1", key.GetValue("Server"));
            Assert.NotNull(Registry.LocalMachine.OpenSubKey(TestKey + @"\From"));
            Assert.Null(Registry.LocalMachine.OpenSubKey(TestKey + @"\Old"));
            Assert.Contains("RegistryValue 'Server=db1' created", Log);
        }

        // A script's SQL runs on the server its connection string names; an old NAV data set
        // past its days is detached from the installation's SQL server (server role, the server
        // named in the registry), its folder and registry key removed.
        [Fact]
        public void SqlActionAndOldNavRemoval()
        {
            // The NAV data set gets a name of PN plus 8 hex digits; the table created in it lets
            // the later insert show that the data set is gone.
            string database = SqlServer.NewDatabase("Setup");
            string nav = "PN" + Guid.NewGuid().ToString("N").Substring(0, 8);
            SqlServer.Execute(nav, "CREATE TABLE Airway (Id int)");
            Directory.CreateDirectory(In("nav", nav));
            File.WriteAllText(In("nav", nav, nav + ".mdf"), "data");
            using (RegistryKey root = Registry.LocalMachine.CreateSubKey(InstallRoot))
            {
                // "host,port" is SQL Server's form for a server on a given port; the tool finds
                // the server through this value for the SQLSERVER role.
                root.SetValue("SqlServerName", "127.0.0.1," + SqlServer.Port);
                root.SetValue("SqlUserName", "setup");
                root.SetValue("SqlPassword", "setup");
            }
            // Entry 1 is 40 days old, past the 30-day Value, so its data set, its folder under nav
            // and the key are removed; entry 2, 5 days old, stays. Dates use the yyyy.MM.dd form.
            using (RegistryKey old = Registry.LocalMachine.CreateSubKey(TestKey + @"\NAV\1"))
            {
                old.SetValue("Name", nav);
                old.SetValue("LastUsed", DateTime.Today.AddDays(-40).ToString("yyyy.MM.dd"));
            }
            using (RegistryKey recent = Registry.LocalMachine.CreateSubKey(TestKey + @"\NAV\2"))
                recent.SetValue("LastUsed", DateTime.Today.AddDays(-5).ToString("yyyy.MM.dd"));
            string script = Script("sql.xml", "",
                Action("Sql", "ConnectionString", SqlServer.ConnectionString(database), "Command", "CREATE TABLE Installed (Version nvarchar(10)); INSERT INTO Installed (Version) VALUES ('8.0')") +
                Action("RemoveOldNav", "SqlRole", "SQLSERVER", "Root", "HKLM", "Key", TestKey + @"\NAV", "Name", "LastUsed", "Value", "30", "NavDirectory", In("nav")));

            Assert.Equal(0, Run(script));
            using (var connection = new SqlConnection(SqlServer.ConnectionString(database)))
            using (var command = new SqlCommand("SELECT Version FROM Installed", connection))
            {
                connection.Open();
                Assert.Equal("8.0", command.ExecuteScalar());
            }
            // After the detach the insert into the old data set fails with a SqlException.
            Assert.Throws<SqlException>(() => SqlServer.Execute(nav, "INSERT INTO Airway (Id) VALUES (1)"));
            Assert.False(Directory.Exists(In("nav", nav)));
            Assert.Null(Registry.LocalMachine.OpenSubKey(TestKey + @"\NAV\1"));
            Assert.NotNull(Registry.LocalMachine.OpenSubKey(TestKey + @"\NAV\2"));
        }

        // A file is downloaded from the address a setting gives (the stand-in back-end's
        // web configurations API); a sub-script runs once, later runs pass it by.
        [Fact]
        public void DownloadFromSettingAndSubScriptsRunOnce()
        {
            // @Server reads this value, so the download addresses point at
            // StandIn.Url("WebConfigurations").
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(TestKey))
                key.SetValue("UpdateServer", StandIn.Url("WebConfigurations"));
            Directory.CreateDirectory(In("scripts"));
            File.WriteAllText(In("scripts", "sub1.xml"), "<Migration><MigrationActions>" +
                Action("CopyFiles", "FromFilename", folder + "/src/a.txt", "ToDirectory", folder + "/fromsub") + "</MigrationActions></Migration>");
            // The two downloads differ only in the Timeout parameter, and both must write the same
            // body; the ExecuteScript wildcard takes every XML file in scripts.
            string script = Script("main.xml",
                "<Registry><RegistryParm Name=\"@Server\" Root=\"HKLM\" Key=\"" + TestKey + "\" ValueName=\"UpdateServer\" ValueDefault=\"\"/></Registry>",
                Action("HttpGetFile", "Address", "@Server/api/updated-since?contractName=PrinterSettingsContract&amp;since=2001-01-01", "ToFilename", folder + "/updated.json", "Timeout", "10000") +
                Action("HttpGetFile", "Address", "@Server/api/updated-since?contractName=PrinterSettingsContract&amp;since=2001-01-01", "ToFilename", folder + "/default.json") +
                Action("ExecuteScript", "Filename", folder + "/scripts/*.xml", "ExecuteOption", "IfNotExecuted"));

            Assert.Equal(0, Run(script));
            Assert.Equal("{\"hasChanges\":true}", File.ReadAllText(In("updated.json")));
            Assert.Equal("{\"hasChanges\":true}", File.ReadAllText(In("default.json")));
            Assert.True(File.Exists(In("fromsub", "a.txt")));
            // The copy made by the sub-script is deleted, so the second run would recreate it only
            // if sub1.xml ran again.
            File.Delete(In("fromsub", "a.txt"));
            Assert.Equal(0, Run(script));
            // With IfNotExecuted the second run passes by the sub-script it already ran, so the
            // deleted copy stays gone.
            Assert.False(File.Exists(In("fromsub", "a.txt")));
        }

        // The crew-briefing credentials of the old program become installed accounts (ICAO code
        // from the user name) and users of this machine.
        [Fact]
        public void OldCredentialsMoveToAccountsAndUsers()
        {
            // The old program's settings: the first set has no suffix on its value names, the
            // second has the suffix "Second".
            const string credentials = @"Software\VB and VBA Program Settings\PPS2CB\Credentials";
            using (new Installation())
            {
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(credentials))
                {
                    // Each set gives the suffix, a user name whose first three letters are the
                    // ICAO code (FRA, CPH), and the account name.
                    foreach (var set in new[] { new[] { "", "FRAanna", "Frankfurt Air" }, new[] { "Second", "CPHbo", "Nordic Cargo" } })
                    {
                        key.SetValue("Username" + set[0], set[1]);
                        key.SetValue("Password" + set[0], "pw" + set[0]);
                        key.SetValue("PPSDir" + set[0], In(set[1]));
                        key.SetValue("PPSName" + set[0], set[2]);
                    }
                }
                // The finally block deletes the old credentials, which Dispose does not cover.
                try
                {
                    // Only the accounts move with OverwriteExistent set to true.
                    string script = Script("credentials.xml", "",
                        Action("SpecialMoveRegistryCredentials", "MigrateItem", "Accounts", "OverwriteExistent", "true") +
                        Action("SpecialMoveRegistryCredentials", "MigrateItem", "Users"));
                    Assert.Equal(0, Run(script));
                    using (RegistryKey account = Registry.LocalMachine.OpenSubKey(@"Software\Selnotix\Accounts\2"))
                    {
                        // The second credential set becomes account 2, with CPH taken from CPHbo.
                        Assert.Equal("CPH", account.GetValue("ICAO_ID"));
                        Assert.Equal("Nordic Cargo", account.GetValue("Name"));
                        Assert.Equal(In("CPHbo"), account.GetValue("Path"));
                    }
                    using (RegistryKey user = Registry.CurrentUser.OpenSubKey(@"Software\Selnotix\Users\2"))
                    {
                        Assert.Equal("CPHbo", user.GetValue("UserName"));
                        Assert.Equal("pwSecond", user.GetValue("Password"));
                        // CurrentAccount ties user 2 to account 2.
                        Assert.Equal("2", user.GetValue("CurrentAccount"));
                    }
                    using (RegistryKey account = Registry.LocalMachine.OpenSubKey(@"Software\Selnotix\Accounts\1"))
                        Assert.Equal("FRA", account.GetValue("ICAO_ID"));
                }
                finally
                {
                    Registry.CurrentUser.DeleteSubKeyTree(@"Software\VB and VBA Program Settings\PPS2CB", false);
                }
            }
        }

        // /liveupdate fetches the data packages whose SHA1 differs from the server's list (the
        // stand-in's live-update server, which its .exe.config names) and unpacks them; unchanged
        // packages are not fetched again.
        [Fact]
        public void LiveUpdateFetchesChangedPackages()
        {
            // Written in upper case; registry key names ignore case.
            const string configuration = @"SOFTWARE\SELNOTIX\PPS8\CurrentVersion\Common\Configuration";
            string bin = In("program");
            Directory.CreateDirectory(bin);
            // The whole build output is copied to a folder of the test's own, so the .exe.config
            // can be rewritten without changing the shared build.
            foreach (string file in Directory.GetFiles(Path.GetDirectoryName(Program)))
                File.Copy(file, Path.Combine(bin, Path.GetFileName(file)));
            string config = Path.Combine(bin, "SelnoTixSetupMigrationTool.exe.config");
            // The server address in the copied config is replaced with StandIn.Url(""), so the
            // tool asks that server for its package list.
            File.WriteAllText(config, File.ReadAllText(config).Replace("http://127.0.0.1:8740/", StandIn.Url("")));
            using (new Installation())
            {
                // Creates the empty Liveupdate key and sets LiveUpdateVersion under Install before
                // the tool runs.
                Registry.LocalMachine.CreateSubKey(configuration + @"\Liveupdate").Dispose();
                using (RegistryKey install = Registry.LocalMachine.CreateSubKey(configuration + @"\Install"))
                    install.SetValue("LiveUpdateVersion", "2_0_0");
                string exe = Path.Combine(bin, "SelnoTixSetupMigrationTool.exe");
                // The first argument is the target folder; the packages arrive under
                // folder/LiveUpdate.
                Assert.Equal(0, RunProgram(exe, folder, "/liveupdate"));
                Assert.Contains("EKCH;EKCH 150120Z", File.ReadAllText(In("LiveUpdate", "WX", "WX", "metars.txt")));
                Assert.True(File.Exists(In("LiveUpdate", "WX", "WXDATA.zip")));
                // Only the unpacked folder is deleted and WXDATA.zip stays, so the second run sees
                // the package unchanged and does not fetch or unpack it again.
                Directory.Delete(In("LiveUpdate", "WX", "WX"), true);
                Assert.Equal(0, RunProgram(exe, folder, "/liveupdate"));
                Assert.False(Directory.Exists(In("LiveUpdate", "WX", "WX")));
            }
        }
    }
}
