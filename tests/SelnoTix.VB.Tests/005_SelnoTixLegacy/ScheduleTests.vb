' Checks that Schedule.CreateSchedule saves a task whose program, arguments, working directory,
' run limit and triggers follow from its arguments. It reads the task back through a fresh
' Scheduler. Pointing Scheduler.TasksFolder at a temporary folder first means the Finally block
' removes the saved task along with that folder.
Imports TaskScheduler

Namespace LegacySchedule
    ' A scheduled task (daily every interval minutes and on logon); here kept by the Task Scheduler stand-in.
    Public Class ScheduleTests
        <Fact>
        Public Sub ScheduleRunsEveryIntervalThroughTheDayAndOnLogon()
            Dim dir = Path.Combine(Path.GetTempPath(), "sched-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Dim exe = Path.Combine(dir, "LiveUpdate.exe")
            ' An empty file is enough for the program to exist. The final assertion shows that a
            ' missing program makes CreateSchedule throw.
            File.WriteAllText(exe, "")
            Scheduler.TasksFolder = Path.Combine(dir, "Tasks")
            Try
                Schedule.CreateSchedule("PPS LiveUpdate", 15, True, exe, "/silent", "Checks for updates")
                Dim saved = New Scheduler().Tasks("PPS LiveUpdate")
                Assert.Equal(exe, saved.ApplicationName)
                Assert.Equal("/silent", saved.Parameters)
                ' The working directory is the program's own folder.
                Assert.Equal(dir, saved.WorkingDirectory)
                Assert.Equal(TimeSpan.FromMinutes(30), saved.MaxRunTime)
                Dim daily = saved.Triggers.OfType(Of DailyTrigger)().Select(Function(t) t.ToString()).ToList()
                ' A 15-minute interval gives 24 × 60 / 15 = 96 slots a day. Midnight is not among
                ' the triggers, which leaves 95, from 00:15 to 23:45.
                Assert.Equal(95, daily.Count)
                Assert.Equal("Daily 00:15", daily.First())
                Assert.Equal("Daily 23:45", daily.Last())
                Assert.Single(saved.Triggers.OfType(Of OnLogonTrigger)())

                Assert.Throws(Of Exception)(Sub() Schedule.CreateSchedule("Missing", 15, False, Path.Combine(dir, "none.exe"), "", ""))
            Finally
                Directory.Delete(dir, True)
            End Try
        End Sub
    End Class
End Namespace
