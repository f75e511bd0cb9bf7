using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml.Linq;
using Xunit;

namespace SelnoTix.Tests.ASWebServices
{
    /// <summary>
    /// The stand-in back-end (stubs/ASWebServicesStandIn), started from its built exe for the test run
    /// on a free loopback port of its own, so that test runs of other checkouts don't share it.
    /// </summary>
    internal static class StandIn
    {
        private static readonly object s_Lock = new object();
        private static Process s_Process;
        private static int s_Port;

        public static int Port
        {
            get
            {
                Start();
                return s_Port;
            }
        }

        public static string RepoRoot
        {
            get
            {
                var dir = new DirectoryInfo(Path.GetDirectoryName(typeof(StandIn).Assembly.Location));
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
                if (s_Process == null)
                {
                    var free = new TcpListener(IPAddress.Loopback, 0);
                    free.Start();
                    s_Port = ((IPEndPoint)free.LocalEndpoint).Port;
                    free.Stop();
                    s_Process = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Folder, "ASWebServicesStandIn.exe") + "\" " + s_Port) { UseShellExecute = false, RedirectStandardOutput = true });
                    EventHandler stop = (s, e) => { if (!s_Process.HasExited) s_Process.Kill(); };
                    AppDomain.CurrentDomain.DomainUnload += stop;
                    AppDomain.CurrentDomain.ProcessExit += stop;
                    // It writes its "listening" line once every service is hosted; the rest of its output is read on.
                    string line;
                    while ((line = s_Process.StandardOutput.ReadLine()) != null && !line.Contains("listening"))
                    {
                    }
                    new Thread(() => { while (s_Process.StandardOutput.ReadLine() != null) { } }) { IsBackground = true }.Start();
                }
            }
        }

        /// <summary>
        /// A domain for a program of the suite: the test's assemblies, with the program's own .exe.config from its build
        /// folder, the stand-in endpoints of its appSettings file pointed at this run's stand-in. The domain is left to the
        /// process's end: unloading it can crash Mono's runtime later.
        /// </summary>
        public static AppDomain ProgramDomain(string part, string exe)
        {
            string bin = Path.Combine(RepoRoot, part, "src", "bin", "Debug", "net48");
            var config = XDocument.Load(Path.Combine(bin, exe + ".config"));
            XElement appSettings = config.Root.Element("appSettings");
            string path = Path.Combine(Path.GetTempPath(), exe + "-" + Guid.NewGuid().ToString("N") + ".config");
            File.WriteAllText(path + ".appSettings", File.ReadAllText(Path.Combine(bin, (string)appSettings.Attribute("file"))).Replace("127.0.0.1:8740/", "127.0.0.1:" + Port + "/"));
            appSettings.SetAttributeValue("file", path + ".appSettings");
            config.Save(path);
            return AppDomain.CreateDomain(exe, null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(StandIn).Assembly.Location), ConfigurationFile = path });
        }

        /// <summary>
        /// The lines of a record the stand-in keeps of what it was sent.
        /// </summary>
        public static string[] Records(string name)
        {
            string path = Path.Combine(Folder, "data", "records", name + ".txt");
            return File.Exists(path) ? File.ReadAllLines(path) : new string[0];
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
