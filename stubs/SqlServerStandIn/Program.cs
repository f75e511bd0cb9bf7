// Stand-in for Microsoft SQL Server, which can't be had here. A small TDS 7.4 server on 127.0.0.1 that
// System.Data.SqlClient connects to (pre-login without encryption, login, SQL batches, RPC calls of stored
// procedures and of sp_executesql with parameters, result sets, errors as ERROR tokens). Each database named
// by a connection string's Initial Catalog is a SQLite file <catalog>.sqlite in the database folder; the
// statements are run by SQLite (Mono.Data.Sqlite over libsqlite3) after the T-SQL forms the suite uses are
// translated (see Translator.cs). A stored procedure is kept as its body in the stand-in's form (see Engine.cs).
//
// Start: mono SqlServerStandIn.exe PORT [database folder [parent process id]]
// (default folder: a new one under the temp folder). Given a parent process, it stops when that process has ended,
// and removes the database folder if it made that folder itself.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 1433;
            string folder = args.Length > 1 ? args[1] : Path.Combine(Path.GetTempPath(), "SqlServerStandIn-" + Guid.NewGuid().ToString("N"));
            bool madeFolder = !Directory.Exists(folder);
            Directory.CreateDirectory(folder);
            if (args.Length > 2)
                new Thread(() => StopWithParent(int.Parse(args[2]), madeFolder ? folder : null)) { IsBackground = true }.Start();
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in on 127.0.0.1," + port + ", databases in " + folder);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                var session = new TdsSession(client, folder);
                new Thread(session.Run) { IsBackground = true }.Start();
            }
        }

        private static void StopWithParent(int parentId, string folderToRemove)
        {
            // Mono cannot wait for a process it did not start, so the parent is looked for once a second.
            try
            {
                while (true)
                {
                    System.Diagnostics.Process.GetProcessById(parentId).Dispose();
                    Thread.Sleep(1000);
                }
            }
            catch (ArgumentException)
            {
            }
            if (folderToRemove != null)
                try { Directory.Delete(folderToRemove, true); } catch (IOException) { }
            Environment.Exit(0);
        }
    }
}
