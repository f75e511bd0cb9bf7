/*
 * Tests for the logging setup: each test builds an ASLogConfiguration from a Logging XML element,
 * or uses a preset or a target directly. Loggers come from the shared ASLogManager.Instance
 * singleton, and each one is created for its own empty marker class. The output is then checked
 * where it lands: a file under LogFile.Folder, a swapped Console.Error, or an event log reached
 * through EventLogs. Other tests check the log4net XML that SetTypeConfiguration writes and how
 * composite targets name their appenders. Console.Error is process-wide, so any test that swaps it
 * restores it in a finally block.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration;
using SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration.Output_Targets;
using Xunit;

namespace SelnoTix.Tests.ErrorHandling
{
    /// <summary>
    /// xUnit runs tests of one collection one after another, so the Console.Error swaps and the
    /// shared log manager do not overlap with other ASErrorHandling tests.
    /// </summary>
    [Collection("ASErrorHandling")]
    public class LogConfigurationTests
    {
        /// <summary>
        /// Empty marker types give CreateLog and SetTypeConfiguration a distinct Type per test; the
        /// logger name checked later is that type's FullName.
        /// </summary>
        class FileConfigured { }
        class ConsoleConfigured { }
        class EventLogConfigured { }
        class NormalConfigured { }

        /// <summary>
        /// Parses a literal and returns its root element; malformed XML makes LoadXml throw, which
        /// fails the test.
        /// </summary>
        static XmlElement Xml(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc.DocumentElement;
        }

        [Fact]
        public void XmlFileTargetConfiguresTheTypeLogger()
        {
            // Touching LogFile.Folder runs LogFile's static constructor first, so the folder
            // exists before the logger opens the file.
            var file = Path.Combine(LogFile.Folder, "xml.log");
            // Only Info is left enabled, with a pattern that turns an Info call into a line
            // starting with "INFO~" followed by the message.
            var config = new ASLogConfiguration(Xml(
                "<Logging><InfoConfig><FileTarget FileName='" + file + "' ConversionPattern='%level~%message%newline'/></InfoConfig>" +
                "<DebugConfig Enabled='false'/><WarningConfig Enabled='False'/><ErrorConfig Enabled='false'/><FatalConfig Enabled='false'/></Logging>"));
            var log = ASLogManager.Instance.CreateLog(typeof(FileConfigured), config);
            var msg = LogFile.Unique("xml");
            log.Info(msg);
            // LogFile.Read opens the file with shared access, so it can read while the appender
            // still holds it open.
            Assert.Contains("INFO~" + msg, LogFile.Read(file));
        }

        [Fact]
        public void CreateParsesOnlyLoggingElements()
        {
            // A root element named Logger instead of Logging gets back the DefaultConfiguration
            // instance itself; Assert.Same checks reference identity.
            Assert.Same(ASLogConfiguration.DefaultConfiguration, ASLogConfiguration.Create(Xml("<Logger LogLevel='Normal'/>")));

            // The lowercase preset name is accepted, and the preset decides Debug: it stays
            // disabled even though the child element sets Enabled='true'.
            var normal = ASLogConfiguration.Create(Xml("<Logging LogLevel='normal'><DebugConfig Enabled='true'/></Logging>"));
            Assert.False(normal.Debug.IsEnabled);
            Assert.False(normal.Info.IsEnabled);
            Assert.True(normal.Warning.IsEnabled);
            Assert.IsType<ASCompositeOutputTarget>(normal.Fatal.Target);
        }

        [Fact]
        public void SetTypeConfigurationRefersToEachAppenderOnce()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<log4net/>");
            // A bare log4net root is passed in, and SetTypeConfiguration adds the logger and
            // appender elements to it.
            Assert.True(new ASLogConfiguration().SetTypeConfiguration(doc, typeof(FileConfigured)));

            var logger = (XmlElement)doc.SelectSingleNode("/log4net/logger");
            Assert.Equal(typeof(FileConfigured).FullName, logger.GetAttribute("name"));
            Assert.Equal("DEBUG", ((XmlElement)logger.SelectSingleNode("level")).GetAttribute("value"));
            var refs = logger.SelectNodes("appender-ref").Cast<XmlElement>().Select(e => e.GetAttribute("ref")).ToList();
            // The refs are sorted before comparing, so only the set of names is checked; each name
            // is a target name, a kind, and an optional bracketed detail.
            Assert.Equal(new[] { "Default.Console[StdOut]", "Default.DebugWindow", "Default.LogFile[AppLog.log]" }, refs.OrderBy(r => r));
            // Every appender-ref has a matching appender element in the same document, so none of
            // the references is left dangling.
            foreach (var r in refs)
                Assert.NotNull(doc.SelectSingleNode("/log4net/appender[@name='" + r + "']"));
        }

        [Fact]
        public void ConsoleTargetWritesToTheChosenStream()
        {
            // Only ErrorConfig is enabled, with a console target on stderr; the pattern is the
            // bare message plus a newline.
            var config = new ASLogConfiguration(Xml(
                "<Logging><ErrorConfig><ConsoleTarget Stream='stderr' ConversionPattern='%message%newline'/></ErrorConfig>" +
                "<DebugConfig Enabled='false'/><InfoConfig Enabled='false'/><WarningConfig Enabled='false'/><FatalConfig Enabled='false'/></Logging>"));
            var log = ASLogManager.Instance.CreateLog(typeof(ConsoleConfigured), config);
            var msg = LogFile.Unique("stderr");
            var err = new StringWriter();
            var old = Console.Error;
            Console.SetError(err);
            // CriticalError goes to the ErrorConfig target, the only one enabled here, and its
            // output ends up in the StringWriter.
            try { log.CriticalError(msg); }
            finally { Console.SetError(old); }
            Assert.Contains(msg, err.ToString());
        }

        [Fact]
        public void NormalPresetWritesWarningsButNotInfo()
        {
            // The event log store is switched before the logger is created, as in the event log
            // test below.
            EventLogs.UseLocalStore();
            // The Normal preset comes without child elements; the stderr check below shows that
            // its warnings go to the console error stream.
            var log = ASLogManager.Instance.CreateLog(typeof(NormalConfigured), ASLogConfiguration.Create(Xml("<Logging LogLevel='Normal'/>")));
            string warn = LogFile.Unique("warn"), info = LogFile.Unique("info");
            var err = new StringWriter();
            var old = Console.Error;
            Console.SetError(err);
            try { log.Warning(warn); log.Info(info); }
            finally { Console.SetError(old); }
            Assert.Contains(warn, err.ToString());
            // The Info message is missing from the same captured output, so the preset filters
            // Info out.
            Assert.DoesNotContain(info, err.ToString());
        }

        [Fact]
        public void CompositeKeepsOneTargetPerTypeAndFlattensNames()
        {
            var inner = new ASCompositeOutputTarget("Inner");
            inner.AddTarget(new ASDebugWindowLogOutputTarget("Dbg"));
            var outer = new ASCompositeOutputTarget("Outer");
            // Two log-file targets go into one composite; only the later one, "Second", keeps its
            // appender name.
            outer.AddTarget(new ASLogFileLogOutputTarget("First", "a.log"));
            outer.AddTarget(new ASLogFileLogOutputTarget("Second", "b.log"));
            outer.AddTarget(inner);
            // The nested composite contributes its own targets' names instead of its own name,
            // after the outer file target.
            Assert.Equal(new[] { "Second.LogFile[b.log]", "Dbg.DebugWindow" }, outer.ExtractAppenderNames());
        }

        [Fact]
        public void EventLogTargetWritesToTheNamedLog()
        {
            EventLogs.UseLocalStore();
            // ApplicationName becomes the entry's Source, and LogName picks the log that
            // EventLogs.Find searches.
            var config = new ASLogConfiguration(Xml(
                "<Logging><FatalConfig><EventLogTarget ApplicationName='PPS035' LogName='PPS035Log' ConversionPattern='%message'/></FatalConfig>" +
                "<DebugConfig Enabled='false'/><InfoConfig Enabled='false'/><WarningConfig Enabled='false'/><ErrorConfig Enabled='false'/></Logging>"));
            var log = ASLogManager.Instance.CreateLog(typeof(EventLogConfigured), config);
            var msg = LogFile.Unique("evt");
            log.FatalError(msg);
            var entry = EventLogs.Find("PPS035Log", msg);
            Assert.NotNull(entry);
            Assert.Equal("PPS035", entry.Source);
            // A FatalError call is written as an Error-type entry.
            Assert.Equal(EventLogEntryType.Error, entry.EntryType);
        }
    }
}
