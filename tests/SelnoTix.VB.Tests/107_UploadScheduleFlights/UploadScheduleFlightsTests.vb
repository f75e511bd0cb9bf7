Imports System.Threading
Imports ASUploadScheduleFlightsLegacy

Namespace SuitePrograms
    ' UploadScheduleFlights.exe run as its scheduled task runs it: ImportDef.xml beside the exe, the
    ' schedule file it names, and the legacy scheduled-flight service of the stand-in, which keeps
    ' each flight it received.
    <Collection("SuitePrograms")>
    Public Class UploadScheduleFlightsTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        Private Function NewRun() As ProgramRun
            Return New ProgramRun("107_UploadScheduleFlights", "UploadScheduleFlights.exe", "LegacyScheduledFlightServiceEndpointAddress", StandIn.Url("LegacyScheduledFlightService"))
        End Function

        Private Shared Sub WriteDefinition(ByVal run As ProgramRun, ByVal system As String, ByVal importFile As String, ByVal separator As String, ByVal ppsName As String, ByVal ParamArray lines As String())
            Dim xml = "<clsDefinition><ScheduleSystem>" & system & "</ScheduleSystem><ImportFile>" & importFile & "</ImportFile><Separator>" & separator &
                      "</Separator><PPSName>" & ppsName & "</PPSName><Lines>"
            For Each line In lines
                Dim f = line.Split(","c)
                xml &= "<clsLine><Field>" & f(0) & "</Field><Position>" & f(1) & "</Position>" & If(f.Length > 2, "<Format>" & f(2) & "</Format>", "") &
                       If(f.Length > 3, "<Replace>" & f(3) & "</Replace><ReplaceWith>" & f(4) & "</ReplaceWith>", "") & "</clsLine>"
            Next
            File.WriteAllText(Path.Combine(run.Folder, "ImportDef.xml"), xml & "</Lines></clsDefinition>")
        End Sub

        ' The stand-in's records of the flights whose number starts with the prefix.
        Private Function Received(ByVal prefix As String) As List(Of String())
            Dim file = StandIn.Record("scheduledflights.txt")
            If Not IO.File.Exists(file) Then Return New List(Of String())
            Return IO.File.ReadAllLines(file).Select(Function(l) l.Split(";"c)).Where(Function(r) r(1).StartsWith(prefix)).ToList()
        End Function

        ' A ';'-separated schedule becomes flights (date and time fields joined,
        ' replace rules applied) that reach the service in one call; the success is logged.
        <Fact>
        Public Sub ScheduleFileIsUploadedAsFlights()
            Dim flt = "T" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Using run = NewRun()
                File.WriteAllText(Path.Combine(run.Folder, "sched.txt"), flt & "1;OY-ABC;EKCH;ESSA;13/12/2026;06:30;07:40;112" & vbLf & flt & "2;OY-ABC;ESSA;EKCH;13/12/2026;08:20;09:25;98" & vbLf)
                WriteDefinition(run, "txt", Path.Combine(run.Folder, "sched.txt"), ";", "PPS-DEMO", "FLT,1", "ACFT,2,,-,", "DEP,3", "DEST,4",
                                "SDD,5,DD/MM/YYYY", "SDT,6,HH:MM", "SAD,5,DD/MM/YYYY", "SAT,7,HH:MM", "PAX,8")

                Assert.Equal(0, run.Run())

                Dim flights = Received(flt)
                Assert.Null(run.Text("ImportERR.txt"))
                Assert.Equal({flt & "1", "OYABC", "EKCH", "ESSA", "2026-12-13T06:30:00", "2026-12-13T07:40:00", "112"},
                             {flights(0)(1), flights(0)(2), flights(0)(3), flights(0)(4), flights(0)(7), flights(0)(8), flights(0)(9)})
                Assert.Equal(2, flights.Count)
                Assert.Contains("Upload Succeed!", run.Text("ImportLog.txt"))
                Assert.Null(run.Text("ImportERR.txt"))
            End Using
        End Sub

        ' Of the RMP folder's files only the newest is read, with its crew blocks after
        ' the counts; after the upload every RMP file of the folder is deleted.
        <Fact>
        Public Sub NewestRmpFileIsReadAndTheFolderEmptied()
            Dim flt = "R" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Using run = NewRun()
                Dim rmp = Path.Combine(run.Folder, "rmp")
                Directory.CreateDirectory(rmp)
                File.WriteAllText(Path.Combine(rmp, "old.rmp"), "OLD OY-OLD EKCH ESSA 26-12-13 06:30:00" & vbLf)
                Thread.Sleep(1100)
                File.WriteAllText(Path.Combine(rmp, "new.rmp"), flt & " OY-NEW EKBI EKCH 26-12-14 07:15:00 2 X HANSEN JENSEN 2 X Y PEDERSEN LUND END" & vbLf)
                WriteDefinition(run, "RMP", Path.Combine(rmp, "any.rmp"), "SPACE", "PPS-DEMO", "FLT,1", "ACFT,2", "DEP,3", "DEST,4", "SDD,5,YY-MM-DD", "SDT,6,HH:MM:SS", "RMPPILOT,7", "RMPCREW,11")

                Assert.Equal(0, run.Run())

                Assert.Null(run.Text("ImportERR.txt"))
                Dim flight = Received(flt).Single()
                Assert.Equal({"OY-NEW", "EKBI", "EKCH", "HANSEN", "JENSEN", "PEDERSEN", "LUND"},
                             {flight(2), flight(3), flight(4), flight(12), flight(13), flight(14), flight(15)})
                Assert.Empty(Received("OLD").Where(Function(r) r(1) = "OLD"))
                Assert.Empty(Directory.GetFiles(rmp))
            End Using
        End Sub

        ' A day-first date with a two-digit year follows its format, and crew names that end
        ' the line are all read.
        <Fact>
        Public Sub RmpLineWithShortDateAndCrewAtItsEndIsUploaded()
            Dim flt = "S" & Guid.NewGuid().ToString("N").Substring(0, 6)
            Using run = NewRun()
                Dim rmp = Path.Combine(run.Folder, "rmp")
                Directory.CreateDirectory(rmp)
                File.WriteAllText(Path.Combine(rmp, "a.rmp"), flt & " OY-NEW EKBI EKCH 14/12/26 07:15:00 1 X HANSEN 1 X PEDERSEN" & vbLf)
                WriteDefinition(run, "RMP", Path.Combine(rmp, "a.rmp"), "SPACE", "PPS-DEMO", "FLT,1", "DEP,3", "DEST,4", "SDD,5,DD/MM/YY", "SDT,6,HH:MM:SS", "RMPPILOT,7", "RMPCREW,10")

                Assert.Equal(0, run.Run())

                Dim flight = Received(flt).Single()
                Assert.Equal({"2026-12-14T07:15:00", "HANSEN", "PEDERSEN"}, {flight(7), flight(12), flight(14)})
            End Using
        End Sub

        ' The service's refusal (an unknown PPS name) is logged in ImportERR.txt, and the
        ' RMP files stay for the next run; a line too short for the definition ends the run before
        ' anything is sent.
        <Fact>
        Public Sub RefusalsAndBadLinesAreLoggedAndNothingIsDeleted()
            Using run = NewRun()
                Dim rmp = Path.Combine(run.Folder, "rmp")
                Directory.CreateDirectory(rmp)
                File.WriteAllText(Path.Combine(rmp, "a.txt"), "U1 OY-ABC EKCH ESSA 26-12-13 06:30:00" & vbLf)
                WriteDefinition(run, "rmp", Path.Combine(rmp, "a.txt"), "SPACE", "NO-SUCH-PPS", "FLT,1", "DEP,3", "DEST,4", "SDD,5,YY-MM-DD")

                Assert.Equal(0, run.Run())

                Assert.StartsWith("Fejl i data Unknown PPS name 'NO-SUCH-PPS'", run.Text("ImportERR.txt"))
                Assert.True(File.Exists(Path.Combine(rmp, "a.txt")))

                File.Delete(Path.Combine(run.Folder, "ImportERR.txt"))
                WriteDefinition(run, "rmp", Path.Combine(rmp, "a.txt"), "SPACE", "PPS-DEMO", "FLT,1", "PAX,9")
                Assert.Equal(0, run.Run())
                Assert.Contains("Index was outside the bounds", run.Text("ImportERR.txt"))
                Assert.Null(run.Text("ImportLog.txt"))
            End Using
        End Sub

        ' Without ImportDef.xml the run does nothing and writes no log.
        <Fact>
        Public Sub WithoutDefinitionNothingHappens()
            Using run = NewRun()
                File.Delete(Path.Combine(run.Folder, "ImportDef.xml"))
                Assert.Equal(0, run.Run())
                Assert.Null(run.Text("ImportERR.txt"))
                Assert.Null(run.Text("ImportLog.txt"))
            End Using
        End Sub

        ' The parts of a date or time are read by their places in the format; MM after HH is
        ' the minute, parts the format lacks stay, and a value that does not fit is refused.
        <Fact>
        Public Sub DateAndTimeFieldsFollowTheirFormat()
            Dim std = CSchedUploader.GetDateTime("DD.MM.YY", "13.12.26", Date.MinValue)
            std = CSchedUploader.GetDateTime("HHMM", "0745", std)
            Assert.Equal(New Date(2026, 12, 13, 7, 45, 0), std)
            Assert.Equal(New Date(2026, 1, 13, 7, 45, 0), CSchedUploader.GetDateTime("MM", "01", std))
            Assert.Throws(Of FormatException)(Function() CSchedUploader.GetDateTime("HH:MM", "7:45", std))
        End Sub
    End Class
End Namespace
