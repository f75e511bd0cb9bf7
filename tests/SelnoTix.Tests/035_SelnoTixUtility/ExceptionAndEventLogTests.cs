/*
 * Tests that ASDomainException subclasses log themselves when constructed, at a level chosen by
 * their severity, and record the user, machine, and program. Also tests that ASEventLog writes
 * entries whose type depends on the call, and that ASErrorMessage raises its handled event with
 * itself as the sender. The EventLogs helper points Mono's event log at files under the test log
 * folder, so entries can be read back without a system event log.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.ErrorHandling
{
    /// <summary>Test helper: Mono's event log kept in files under the test folder.</summary>
    static class EventLogs
    {
        /// <summary>
        /// With MONO_EVENTLOG_TYPE set to "local:" and a path, Mono's EventLog stores entries as
        /// files in that folder.
        /// </summary>
        public static void UseLocalStore() =>
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + Path.Combine(LogFile.Folder, "eventlog"));

        /// <summary>
        /// Returns the first entry whose message contains the text, or null if none does.
        /// </summary>
        public static EventLogEntry Find(string logName, string message) =>
            new EventLog(logName).Entries.Cast<EventLogEntry>().FirstOrDefault(e => e.Message.Contains(message));
    }

    [Collection("ASErrorHandling")]
    public class ExceptionAndEventLogTests
    {
        class FlightDataException : ASDomainException
        {
            /// <summary>
            /// Every instance carries an IOException as its inner exception.
            /// </summary>
            public FlightDataException(SeverityLevel level, string message, object sender) : base(level, message, new IOException("disk"), sender) { }
        }

        [Fact]
        public void ExceptionLogsItselfWithUserAndMachine()
        {
            var msg = LogFile.Unique("flight data");
            // Only constructing the exception is needed to write the log; it is never thrown.
            var ex = new FlightDataException(SeverityLevel.Critical, msg, this);
            Assert.Contains("FATAL " + typeof(FlightDataException).FullName + " - Exception occurred", LogFile.Read());
            Assert.Contains(msg, LogFile.Read());
            // ComputerUser may carry a domain prefix before a backslash, so only the last part is
            // compared.
            Assert.Equal(Environment.UserName, ex.ComputerUser.Split('\\').Last());
            Assert.Equal(Environment.MachineName, ex.ComputerName);
            Assert.Equal(GetType().Assembly.FullName, ex.ProgramName);
        }

        [Fact]
        public void ExceptionSeverityChoosesTheLogLevel()
        {
            // The message sits on the line after the header line, so the level is read from the
            // line before it; i below 1 also covers a marker that wasn't found.
            string Logged(SeverityLevel level)
            {
                var msg = LogFile.Unique(level.ToString());
                new FlightDataException(level, msg, null);
                var lines = LogFile.Read().Split('\n');
                var i = Array.FindIndex(lines, l => l.Contains(msg));
                return i < 1 ? null : lines[i - 1].Substring(0, 5).Trim();
            }
            Assert.Equal("ERROR", Logged(SeverityLevel.HIGH));
            Assert.Equal("WARN", Logged(SeverityLevel.message));
            Assert.Equal("WARN", Logged(SeverityLevel.Warning));
            // NONE logs nothing, so no level is returned.
            Assert.Null(Logged(SeverityLevel.NONE));
        }

        [Fact]
        public void EventLogWritesEntriesByType()
        {
            EventLogs.UseLocalStore();
            var log = new ASEventLog("PPS035Direct");
            string err = LogFile.Unique("err"), dbg = LogFile.Unique("dbg");
            log.ErrorFormat("failed: {0}", err);
            log.Debug(dbg);
            // Resolves the log that the source is registered under on the local machine, ".".
            var logName = EventLog.LogNameFromSourceName("PPS035Direct", ".");
            Assert.Equal(EventLogEntryType.Error, EventLogs.Find(logName, "failed: " + err).EntryType);
            // Debug is written as an Information entry, while ErrorFormat gives an Error entry.
            Assert.Equal(EventLogEntryType.Information, EventLogs.Find(logName, dbg).EntryType);
        }

        [Fact]
        public void ErrorMessageTellsItsHandlers()
        {
            var message = new ASErrorMessage { SeverityLevel = SeverityLevel.Warning, ErrorString = "Route invalid" };
            object handledBy = null;
            // The handler records the sender so the test can check it is the message itself.
            message.MessageHandledEvent += (s, e) => handledBy = s;
            message.RaiseMessageHandledEvent();
            Assert.Same(message, handledBy);
        }
    }
}
