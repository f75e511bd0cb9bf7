Imports System.Windows.Forms
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace EROPSAlternatesTests
    ' UsableEROPSAlternatesSpecifier.exe as PPS starts it for a flight: with the flight's ini file
    ' (on a drive-qualified path: a folder named "C:"), on an installation of its own under Xvfb,
    ' with the stand-in back-end's EROPS, WX and crew-briefing user services; after 25 seconds the
    ' window titles on the display are listed (xwininfo) and the program is stopped.
    <Collection("SuitePrograms")>
    Public Class SpecifyAptsTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        ' Runs the program and gives the window titles and the flight's EROPSAlt list file.
        Private Function Run(ByVal password As String, ByVal shown As String, ByRef list As String) As String
            Using program = New ProgramRun("073_UsableEROPSAlternatesSpecifier", "UsableEROPSAlternatesSpecifier.exe", StandIn.Endpoints("EROPSAltsSpecifierService", "WXDataService", "CrewBriefingUserService"))
                Dim installation As New PpsInstallation(program, password)
                Dim flight = Path.Combine(program.Folder, "C:")
                Directory.CreateDirectory(flight)
                File.WriteAllLines(Path.Combine(flight, "flt.ini"), {"OUTPUTDIR;" & flight, "CURRENTAPTLIST;EGLL,KJFK"})
                Dim windows = program.WindowsAfter("""" & program.Folder & "/C:\flt.ini""", shown)
                Dim files = Directory.GetFiles(flight).Where(Function(f) Not f.EndsWith("flt.ini")).ToList()
                list = If(files.Count = 1, File.ReadAllText(files(0)), String.Join(",", files))
                Return windows
            End Using
        End Function

        ' The ini file makes the flight's output folder the list's folder and writes its
        ' current airport list there; with the installation's credentials the window opens for the
        ' current flight.
        <Fact>
        Public Sub FlightsIniGivesTheListAndTheWindowOpens()
            Dim list As String = Nothing
            Dim windows = Run("secret1", """PPS ETOPS Alternates Specifier - Usable Airport(s) for Current Flight""", list)

            Assert.Equal("EGLL,KJFK", list)
            Assert.Contains("""PPS ETOPS Alternates Specifier - Usable Airport(s) for Current Flight""", windows)
            Assert.DoesNotContain("Invalid User Credentials", windows)
        End Sub

        ' Credential check rule: a user without password is told that the credentials are rejected.
        <Fact>
        Public Sub MissingPasswordIsRejected()
            Dim list As String = Nothing
            Dim windows = Run("", "Invalid User Credentials - PPS ETOPS Alternates Specifier", list)

            Assert.Contains("Invalid User Credentials - PPS ETOPS Alternates Specifier", windows)
        End Sub
    End Class
End Namespace

Namespace EROPSAlternatesTests
    ' The specifier's window built (not shown) on the test's display, offline, with a flight's ini,
    ' on the installation that the application is started on.
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class OfflineListTests
        Private Shared Function Member(Of T)(ByVal form As Object, ByVal name As String) As T
            Return CType(form.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), T)
        End Function

        ' Without the service the current list of the flight comes from its file; Select
        ' All ticks every airport, a second click clears them; the ticked airports are written back
        ' over the file.
        <Fact>
        Public Sub OfflineListIsTickedAndSaved()
            ValneMexTests.Display.Ensure()
            Dim flight = Path.Combine(Path.GetTempPath(), "p073", Guid.NewGuid().ToString("N"), "C:")
            Directory.CreateDirectory(flight)
            File.WriteAllLines(Path.Combine(flight, "flt.ini"), {"OUTPUTDIR;" & flight, "CURRENTAPTLIST;EGLL,KJFK"})
            Try
                Dim form As New UsableEROPSAlternatesSpecifier.SpecifyApts()
                form.InitializeCommDir(Path.GetDirectoryName(flight) & "/C:\flt.ini")
                Dim grid = Member(Of DataGridView)(form, "dgrApts")
                form.BindingContext = New BindingContext()
                Dim handle = grid.Handle
                form.AddChkBoxClmnToDataGridView()
                form.LoadAptICAOsFromFile(True)
                Assert.Equal({"EGLL", "KJFK"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("ICAO").Value)).ToArray())

                Dim selectAll = form.GetType().GetMethod("btnSelectAll_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                selectAll.Invoke(form, {Nothing, EventArgs.Empty})
                Assert.Equal("EGLL,KJFK", form.GetUsableAlternatesSpecified())
                selectAll.Invoke(form, {Nothing, EventArgs.Empty})
                Assert.Equal("", form.GetUsableAlternatesSpecified())

                grid.Rows(1).Cells("Usable").Value = True
                Assert.True(form.WriteSpecifiedEROPSAlternatesToFile(form.GetUsableAlternatesSpecified()))
                Dim list = Directory.GetFiles(flight).Single(Function(f) Not f.EndsWith("flt.ini"))
                Assert.Equal("KJFK", File.ReadAllText(list))
            Finally
                Directory.Delete(Path.GetDirectoryName(flight), True)
            End Try
        End Sub

        ' A saved list file with its codes on several lines (Windows line breaks) gives every code.
        <Fact>
        Public Sub ListFileOnSeveralLinesGivesEveryCode()
            ValneMexTests.Display.Ensure()
            Dim flight = Path.Combine(Path.GetTempPath(), "p073", Guid.NewGuid().ToString("N"), "C:")
            Directory.CreateDirectory(flight)
            File.WriteAllLines(Path.Combine(flight, "flt.ini"), {"OUTPUTDIR;" & flight})
            File.WriteAllText(Path.Combine(flight, MFileLocationsManager.Instance.EROPSAltTxtFileName), "EGLL,KJFK" & vbCrLf & "LFPG" & vbCrLf)
            Try
                Using errors As New Dialogs()
                    Dim form As New UsableEROPSAlternatesSpecifier.SpecifyApts()
                    form.InitializeCommDir(Path.GetDirectoryName(flight) & "/C:\flt.ini")
                    Dim grid = Member(Of DataGridView)(form, "dgrApts")
                    form.BindingContext = New BindingContext()
                    Dim handle = grid.Handle
                    form.AddChkBoxClmnToDataGridView()
                    form.LoadAptICAOsFromFile(True)
                    Assert.Equal({"EGLL", "KJFK", "LFPG"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("ICAO").Value)).ToArray())
                    Assert.Empty(errors.Seen)
                End Using
            Finally
                Directory.Delete(Path.GetDirectoryName(flight), True)
            End Try
        End Sub
    End Class
End Namespace
