/*
 * Runs the performance report logger inside a separate AppDomain made by HostDomain.Start with a
 * given setting value, so the logger's static state and its on/off setting stay apart from the
 * test's own domain. Each test hands a static step method to Run, which executes it there through
 * DoCallBack. The steps take no arguments, so they pass values back through the domain data slots
 * "gufi", "report" and "on". Run then cuts out the part of the saved report that belongs to the
 * step's flight plan GUID.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.Tests.MelneVoVersion;
using SelnoTix.Utility.MelneVo;
using SelnoTix.Utility.WelnoRex;
using Xunit;

namespace SelnoTix.Tests.WelnoRex
{
    public class PerformanceReportLoggerTests : IClassFixture<PerformanceReportLoggerTests.Host>
    {
        /// <summary>
        /// One host domain, set up with the value tRuE, serves every test in the class;
        /// StartProgram runs in it before any test, and the domain is unloaded when the fixture is
        /// disposed.
        /// </summary>
        public class Host : IDisposable
        {
            public readonly AppDomain Domain = HostDomain.Start("tRuE");
            public Host() => Domain.DoCallBack(StartProgram);
            public void Dispose() => AppDomain.Unload(Domain);
        }

        // What the PPS8 program does at start (113 App.xaml.cs).
        static void StartProgram() => MelneVoLocator.Helper = new MelneVo();

        readonly AppDomain host;
        public PerformanceReportLoggerTests(Host h) => host = h.Domain;

        static Guid Gufi
        {
            // Kept as domain data so that Run, working from the test's domain, can read which GUID
            // the step used.
            get => (Guid)AppDomain.CurrentDomain.GetData("gufi");
            set => AppDomain.CurrentDomain.SetData("gufi", value);
        }

        static void SaveReport()
        {
            PerformanceReportLogger.SavePerformanceReport();
            // The newest PerformanceReport-*.txt by last write time is taken, because earlier
            // saves may be in the same directory.
            var file = new DirectoryInfo(PerformanceReportLogger.GetPerformanceReportDir).GetFiles("PerformanceReport-*.txt").OrderBy(f => f.LastWriteTimeUtc).Last();
            AppDomain.CurrentDomain.SetData("report", File.ReadAllText(file.FullName));
        }

        static string Run(AppDomain domain, CrossAppDomainDelegate steps, out string section)
        {
            domain.DoCallBack(steps);
            var report = (string)domain.GetData("report");
            var gufi = domain.GetData("gufi").ToString();
            var start = report.IndexOf(gufi);
            var end = start < 0 ? -1 : report.IndexOf("Performance log for Gufi", start);
            // The section runs from the GUID up to the next "Performance log for Gufi" header, or
            // to the report's end if none follows, and is null when the GUID is absent; with
            // sections for A then B, A's section stops at B's header.
            section = start < 0 ? null : end < 0 ? report.Substring(start) : report.Substring(start, end - start);
            return report;
        }

        static void IsOn() => AppDomain.CurrentDomain.SetData("on", PerformanceReportLogger.UsePerformanceReport);

        [Fact]
        public void ReportingIsOnOnlyWhenTheSettingSaysTrue()
        {
            host.DoCallBack(IsOn);
            Assert.True((bool)host.GetData("on"));
            // Read in the test's own domain, the same property is false.
            Assert.False(PerformanceReportLogger.UsePerformanceReport);
        }

        static void TimeOpenFlightPlan()
        {
            Gufi = Guid.NewGuid();
            PerformanceReportLogger.Start(Gufi, PerformanceActionType.OpenFlightPlan, "opening");
            PerformanceReportLogger.Stop(Gufi, PerformanceActionType.OpenFlightPlan, "opened");
            // A Stop for a type never started under this GUID is expected to leave no entry, as
            // the ATCFiling check confirms.
            PerformanceReportLogger.Stop(Gufi, PerformanceActionType.ATCFiling, "never started");
            SaveReport();
        }

        [Fact]
        public void TimedActionIsWrittenUnderItsFlightPlan()
        {
            Run(host, TimeOpenFlightPlan, out var section);
            Assert.Contains("ActionType: OpenFlightPlan", section);
            Assert.Contains("Elapsed time: ", section);
            Assert.Contains("Comment: opened", section);
            Assert.DoesNotContain("ATCFiling", section);
        }

        [Fact]
        public void NewFlightPlanGuidIsMadeOnceAndKept()
        {
            // Runs in the test's domain: the first read makes a non-empty GUID and the next read
            // returns the same one.
            var first = PerformanceReportLogger.StartNewFlightPlanGuid;
            Assert.NotEqual(Guid.Empty, first);
            Assert.Equal(first, PerformanceReportLogger.StartNewFlightPlanGuid);
        }

        static void DescribeFlight()
        {
            Gufi = Guid.NewGuid();
            PerformanceReportLogger.Start(Gufi, PerformanceActionType.NewFlightPlan, "", "");
            PerformanceReportLogger.UpdateFlightSpecDetails(Gufi, "DLH123 EDDF-EGLL");
            // This Start passes empty details, and the test expects the text from
            // UpdateFlightSpecDetails to stay.
            PerformanceReportLogger.Start(Gufi, PerformanceActionType.DispatchFlight, "", "");
            SaveReport();
        }

        [Fact]
        public void FlightDetailsStayWhenLaterCallsGiveNone()
        {
            Run(host, DescribeFlight, out var section);
            Assert.Contains("DLH123 EDDF-EGLL", section);
        }

        [Fact]
        public void SavedReportNamesTheProgramVersion()
        {
            var report = Run(host, TimeOpenFlightPlan, out _);
            Assert.Contains("**** PERFORMANCE REPORT ****", report);
            Assert.Contains("PPS8 " + HostDomain.ProductVersion, report);
        }

        static void NestedActions()
        {
            Gufi = Guid.NewGuid();
            var action = Guid.NewGuid();
            PerformanceReportLogger.Start(Gufi, action, PerformanceActionType.PerformMainCalculation, "outer");
            PerformanceReportLogger.Start(Gufi, action, PerformanceActionType.PerformMainCalculation, "inner");
            // Both Starts share one action GUID; the test expects Stop to end the newer one,
            // written after the outer entry.
            PerformanceReportLogger.Stop(Gufi, action, PerformanceActionType.PerformMainCalculation, "inner done");
            PerformanceReportLogger.Start(Gufi, PerformanceActionType.Comment, "note");
            SaveReport();
        }

        [Fact]
        public void StopEndsTheNewestActionOfItsTypeAndCommentsAreOneLine()
        {
            Run(host, NestedActions, out var section);
            Assert.True(section.IndexOf("Comment: outer") < section.IndexOf("Comment: inner done"));
            // A Comment action is expected on one line: a UTC time stamp, then the text in quotes.
            Assert.Matches("Comment: [0-9 :-]+Z -- 'note'", section);
        }

        [Fact]
        public void NothingIsRecordedWhileReportingIsOff()
        {
            // The value yes does not turn reporting on, so the GUID never appears in the report
            // and Run gives no section; this extra domain is not the fixture's, so it is unloaded
            // here.
            var off = HostDomain.Start("yes");
            off.DoCallBack(StartProgram);
            Run(off, TimeOpenFlightPlan, out var section);
            Assert.Null(section);
            AppDomain.Unload(off);
        }
    }
}
