/*
 * Tests ASLogManager's loggers: one cached instance per type, the line layout in the default file
 * log, mapping of severities and level names, format placeholders, timers, named and threshold
 * file logs, caller tracing, and the ILogger adapter. Each test writes a unique marker from
 * LogFile.Unique and searches the text LogFile.Read returns, so output from other tests can't
 * match. The ASErrorHandling collection shares this log with the exception tests and keeps them
 * from running in parallel.
 */
using System;
using System.IO;
using Microsoft.Extensions.Logging;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.ErrorHandling
{
    [Collection("ASErrorHandling")]
    public class ASLogTests
    {
        [Fact]
        public void GetLoggerPerTypeIsCachedAndWritesToTheFileLog()
        {
            var log = ASLogManager.Instance.GetLogger(typeof(ASLogTests));
            // A second request for the same type must return the same logger.
            Assert.Same(log, ASLogManager.Instance.GetLogger(typeof(ASLogTests)));
            var msg = LogFile.Unique("j1");
            log.Info(msg);
            // Expected layout: level padded to five characters, the logger's full type name, " -
            // ", then the message.
            Assert.Contains("INFO  SelnoTix.Tests.ErrorHandling.ASLogTests - " + msg, LogFile.Read());
        }

        [Fact]
        public void NamedLoggerWritesOnlyToItsOwnFile()
        {
            var file = Path.Combine(LogFile.Folder, "sub", "named.log");
            // A logger given a name and its own file, here in a subfolder named sub.
            var log = ASLogManager.Instance.GetLogger("Named035", file);
            var msg = LogFile.Unique("named");
            log.Warning(msg);
            Assert.Contains(msg, LogFile.Read(file));
            // The named logger's output must not reach the default log.
            Assert.DoesNotContain(msg, LogFile.Read());
        }

        [Fact]
        public void LogBySeverityMapsEveryNameToItsLevel()
        {
            var log = ASLogManager.Instance.GetLogger(typeof(ASLogTests));
            // Logs a marker at the given severity and returns the first five characters of its
            // line, trimmed, which is the level column; null if no line holds the marker.
            string Line(SeverityLevel s)
            {
                var m = LogFile.Unique(s.ToString());
                log.Log(s, m);
                foreach (var l in LogFile.Read().Split('\n'))
                    if (l.Contains(m)) return l.Substring(0, 5).Trim();
                return null;
            }
            Assert.Equal("DEBUG", Line(SeverityLevel.Debug));
            Assert.Equal("INFO", Line(SeverityLevel.Info));
            // Medium logs as WARN; HIGH and Critical both log as ERROR.
            Assert.Equal("WARN", Line(SeverityLevel.Medium));
            Assert.Equal("ERROR", Line(SeverityLevel.HIGH));
            Assert.Equal("ERROR", Line(SeverityLevel.Critical));
            // NONE writes nothing, so no line holds the marker.
            Assert.Null(Line(SeverityLevel.NONE));
        }

        [Fact]
        public void FormatCallsFillTheirPlaceholders()
        {
            var log = ASLogManager.Instance.GetLogger(typeof(ASLogTests));
            var id = LogFile.Unique("fmt");
            log.WarningFormat("{0} took {1} tries", id, 3);
            Assert.Contains(id + " took 3 tries", LogFile.Read());
            // Placeholder {1} has no argument to fill, and the FormatException reaches the caller.
            Assert.Throws<FormatException>(() => log.DebugFormat("{1}", id));
        }

        [Fact]
        public void TimerLogsIntermediatePointsAndTotal()
        {
            var op = LogFile.Unique("op");
            // Disposing the timer at the end of the using writes the total line; the intermediate
            // point is logged before that.
            using (var t = ASLogManager.Instance.GetLogger(typeof(ASLogTests)).GetTimer(op))
                t.PrintInterMediatePoint("half");
            var text = LogFile.Read();
            Assert.Contains("Intermediate point 'half' of operation: " + op + ", elapsed: ", text);
            Assert.Contains("Operation " + op + " took ", text);
        }

        [Fact]
        public void UseFileLogAddsARollingFileWithItsThreshold()
        {
            var file = Path.Combine(LogFile.Folder, "warn.log");
            // Adds a file log that only takes warning and above, written with the pattern
            // "level|message".
            ASLogManager.Instance.UseFileLog(file, "warning", "%level|%message%newline");
            var log = ASLogManager.Instance.GetLogger(typeof(ASLogTests));
            string info = LogFile.Unique("info"), warn = LogFile.Unique("warn");
            log.Info(info);
            log.Warning(warn);
            var text = LogFile.Read(file);
            Assert.Contains("WARN|" + warn, text);
            // Info is below this log's warning threshold, so it is left out.
            Assert.DoesNotContain(info, text);
        }

        /// <summary>
        /// Case does not matter in level names; each case here maps to a level, and an unknown name
        /// or null gives ALL.
        /// </summary>
        [Theory]
        [InlineData("DEBUGGING", "DEBUG")]
        [InlineData("info", "INFO")]
        [InlineData("Warn", "WARN")]
        [InlineData("err", "ERROR")]
        [InlineData("FatalError", "CRITICAL")]
        [InlineData("verbose", "ALL")]
        [InlineData(null, "ALL")]
        public void StringToLevelIgnoresCaseAndFallsBackToAll(string text, string level)
        {
            Assert.Equal(level, ASLogManager.StringToLevel(text).Name);
        }

        [Fact]
        public void DebugTraceNamesTheCallerBetweenPrefixAndSuffix()
        {
            var prefix = LogFile.Unique("PFX");
            // Logs the prefix, the caller's class and method signature, then the suffix after a
            // colon.
            ASLogManager.Instance.DebugTrace(prefix, "SFX");
            var line = Array.Find(LogFile.Read().Split('\n'), l => l.Contains(prefix));
            Assert.NotNull(line);
            Assert.Contains("DEBUG", line);
            Assert.Contains("ASLogTests.Void DebugTraceNamesTheCallerBetweenPrefixAndSuffix()", line);
            Assert.EndsWith(": SFX", line.TrimEnd());
        }

        [Fact]
        public void LoggingAbstractionsLoggerWritesThroughASLog()
        {
            // Adapter from the Microsoft.Extensions.Logging ILogger to ASLog; its lines appear
            // under ASLogManager's logger name.
            ILogger logger = new LoggingAbstractionsLogger();
            var msg = LogFile.Unique("mel");
            logger.LogWarning(new InvalidOperationException("inner"), msg);
            var text = LogFile.Read();
            Assert.Contains("WARN  SelnoTix.Utility.ASErrorHandling.ASLogManager - " + msg, text);
            Assert.Contains("System.InvalidOperationException: inner", text);
            Assert.False(logger.IsEnabled(LogLevel.None));
            // LogLevel.None is not enabled, and an undefined level value throws.
            Assert.Throws<ArgumentOutOfRangeException>(() => { logger.IsEnabled((LogLevel)42); });
        }
    }
}
