using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;
using SelnoTix.Tests.ASWebServices;

namespace SelnoTix.Tests.SqlServerStandIn
{
    /// <summary>
    /// The SQL Server stand-in (stubs/SqlServerStandIn), started once for the test run on a free loopback port,
    /// its databases in a new temp folder; it stops when the test process ends. Each test class takes a database of its own: <see cref="NewDatabase"/>
    /// loads a part's schema script into it, and the test inserts its rows with parameterised SQL.
    /// </summary>
    internal static class SqlServer
    {
        private static readonly object s_Lock = new object();
        private static Process s_Process;
        private static int s_Port;

        public static int Port
        {
            get
            {
                lock (s_Lock)
                {
                    if (s_Process == null)
                    {
                        var free = new TcpListener(IPAddress.Loopback, 0);
                        free.Start();
                        s_Port = ((IPEndPoint)free.LocalEndpoint).Port;
                        free.Stop();
                        string exe = Path.Combine(StandIn.RepoRoot, "stubs", "SqlServerStandIn", "bin", "Debug", "net48", "SqlServerStandIn.exe");
                        string folder = Path.Combine(Path.GetTempPath(), "SqlServerStandIn-" + Guid.NewGuid().ToString("N"));
                        // it stops with this test process and removes its folder
                        string arguments = "\"" + exe + "\" " + s_Port + " \"" + folder + "\" " + Process.GetCurrentProcess().Id;
                        s_Process = Process.Start(new ProcessStartInfo("mono", arguments) { UseShellExecute = false, RedirectStandardOutput = true });
                        s_Process.StandardOutput.ReadLine();
                    }
                    return s_Port;
                }
            }
        }

        public static string ConnectionString(string database) =>
            "Data Source=127.0.0.1," + Port + ";Initial Catalog=" + database + ";User ID=standin;Password=standin";

        /// <summary>A new, empty database with the given part's schema script (path from the repository root) run in it.</summary>
        public static string NewDatabase(string name, params string[] scripts)
        {
            string database = name + "_" + Guid.NewGuid().ToString("N").Substring(0, 8);
            foreach (string script in scripts)
                RunScript(database, Path.Combine(StandIn.RepoRoot, script));
            return database;
        }

        /// <summary>Runs a .sql file batch by batch; batches are separated by lines that read GO.</summary>
        public static void RunScript(string database, string path)
        {
            foreach (string batch in Regex.Split(File.ReadAllText(path), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase).Where(b => b.Trim().Length > 0))
                Execute(database, batch);
        }

        /// <summary>Runs SQL with parameters given as name, value pairs ("@Id", 1, "@Name", "EDDF", ...); a value may be a SqlParameter.</summary>
        public static int Execute(string database, string sql, params object[] parameters)
        {
            using (var connection = new SqlConnection(ConnectionString(database)))
            using (var command = new SqlCommand(sql, connection))
            {
                for (int i = 0; i < parameters.Length; i += 2)
                {
                    if (parameters[i + 1] is SqlParameter given)
                        command.Parameters.Add(given).ParameterName = (string)parameters[i];
                    else
                        command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1] ?? DBNull.Value);
                }
                connection.Open();
                return command.ExecuteNonQuery();
            }
        }
    }
}
