/*
 * Shared helpers for the ASErrorHandling tests: a per-run temp folder, a root file log set up once
 * on first use, reading any log back while it is still open, and unique message markers that keep
 * one test's lines apart from another's.
 */
using System;
using System.IO;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.ErrorHandling
{
    /// <summary>Test helper: one root file log for the 035 tests, read back while log4net holds it open.</summary>
    [CollectionDefinition("ASErrorHandling")]
    public class ASErrorHandlingCollection { }

    static class LogFile
    {
        /// <summary>
        /// The folder is a new GUID for each test process, so runs never share log files.
        /// </summary>
        public static readonly string Folder = Path.Combine(Path.GetTempPath(), "selnotix035-" + Guid.NewGuid().ToString("N"));
        public static readonly string Root = Path.Combine(Folder, "root.log");

        static LogFile()
        {
            Directory.CreateDirectory(Folder);
            // The static constructor creates the folder before UseFileLog, so root.log can be
            // created in it; the "All" level lets every message through.
            ASLogManager.Instance.UseFileLog(Root, "All", "%-5level %logger - %message%newline");
        }

        public static string Read(string path = null)
        {
            path = path ?? Root;
            // A log that was never written reads as empty text, so Assert.Contains fails with a
            // message instead of an IO exception.
            if (!File.Exists(path)) return "";
            using (var s = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
            using (var r = new StreamReader(s))
                return r.ReadToEnd();
        }

        /// <summary>
        /// For example, Unique("xml") gives "xml-" followed by the first eight hex digits of a
        /// fresh GUID.
        /// </summary>
        public static string Unique(string text) => text + "-" + Guid.NewGuid().ToString("N").Substring(0, 8);
    }
}
