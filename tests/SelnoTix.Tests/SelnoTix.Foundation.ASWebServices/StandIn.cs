using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using Xunit;

namespace SelnoTix.Tests.ASWebServices
{
    /// <summary>
    /// The stand-in back-end on 127.0.0.1:8740 (stubs/ASWebServicesStandIn): used if running,
    /// else started from its built exe for the test run.
    /// </summary>
    internal static class StandIn
    {
        public const int Port = 8740;
        private static readonly object s_Lock = new object();
        private static Process s_Process;

        public static string RepoRoot
        {
            get
            {
                var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
                while (!File.Exists(Path.Combine(dir.FullName, "SelnoTix.sln")))
                    dir = dir.Parent;
                return dir.FullName;
            }
        }

        public static string Folder => Path.Combine(RepoRoot, "stubs", "ASWebServicesStandIn", "bin", "Debug", "net48");

        public static string Url(string service)
        {
            Start();
            return "http://127.0.0.1:" + Port + "/" + service;
        }

        public static void Start()
        {
            lock (s_Lock)
            {
                if (!Listening())
                {
                    s_Process = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Folder, "ASWebServicesStandIn.exe") + "\" " + Port) { UseShellExecute = false });
                    EventHandler stop = (s, e) => { if (!s_Process.HasExited) s_Process.Kill(); };
                    AppDomain.CurrentDomain.DomainUnload += stop;
                    AppDomain.CurrentDomain.ProcessExit += stop;
                    for (int i = 0; i < 100 && !Listening(); i++)
                        Thread.Sleep(100);
                }
            }
        }

        /// <summary>
        /// The lines of a record the stand-in keeps of what it was sent.
        /// </summary>
        public static string[] Records(string name)
        {
            string path = Path.Combine(Folder, "data", "records", name + ".txt");
            return File.Exists(path) ? File.ReadAllLines(path) : new string[0];
        }

        private static bool Listening()
        {
            try
            {
                using (var client = new TcpClient())
                {
                    client.Connect("127.0.0.1", Port);
                    return true;
                }
            }
            catch (SocketException)
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Tests that register into the one static web service factory container run one at a time.
    /// </summary>
    [CollectionDefinition("WebServiceFactories")]
    public class WebServiceFactoriesCollection
    {
    }
}
