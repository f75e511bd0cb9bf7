Imports System.Diagnostics
Imports System.Xml.Linq

Namespace SuitePrograms
    ' A program of the suite installed in a folder of its own (a copy of its build output), with its
    ' .exe.config pointing its back-end endpoints at the stand-in, and started there with mono.
    Public Class ProgramRun
        Implements IDisposable

        Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "prog-" & Guid.NewGuid().ToString("N"))
        Public ReadOnly Exe As String
        ' Environment of the program's process beyond the test's own (HOME, TMPDIR, MONO_REGISTRY_PATH...).
        Public ReadOnly Environment As New Dictionary(Of String, String)

        Public Sub New(ByVal part As String, ByVal exeName As String, ByVal ParamArray settings As String())
            Dim output = Path.Combine(SqlServerStandIn.SqlServer.RepoRoot, part, "src", "bin", "Debug", "net48")
            Directory.CreateDirectory(Folder)
            For Each file In Directory.GetFiles(output)
                IO.File.Copy(file, Path.Combine(Folder, Path.GetFileName(file)))
            Next
            Exe = Path.Combine(Folder, exeName)
            ' The program's own configuration (binding redirects...) with the test's settings.
            Dim config = XDocument.Load(Exe & ".config")
            config.Root.Elements("appSettings").Remove()
            Dim appSettings As New XElement("appSettings")
            For i = 0 To settings.Length - 1 Step 2
                appSettings.Add(New XElement("add", New XAttribute("key", settings(i)), New XAttribute("value", settings(i + 1))))
            Next
            config.Root.AddFirst(appSettings)
            config.Save(Exe & ".config")
        End Sub

        Public Function Start(ByVal command As String, ByVal args As String) As Process
            Dim psi As New ProcessStartInfo(command, args) With {.UseShellExecute = False, .WorkingDirectory = Folder}
            psi.EnvironmentVariables("MONO_IOMAP") = "all"
            For Each pair In Environment
                psi.EnvironmentVariables(pair.Key) = pair.Value
            Next
            Return Process.Start(psi)
        End Function

        ' Runs the exe to its end (within a minute) and gives its exit code.
        Public Function Run(Optional ByVal args As String = "") As Integer
            Using p = Start("mono", """" & Exe & """ " & args)
                Assert.True(p.WaitForExit(60000), Path.GetFileName(Exe) & " did not end")
                Return p.ExitCode
            End Using
        End Function

        ' Starts the exe with the arguments under Xvfb, lists the window titles on the display
        ' (xwininfo) after 25 seconds, or, where a title is to be shown, once it is on the display (within
        ' a minute and a half more), stops the program and gives that list; a title that did not show
        ' fails the test with the list and the program's output, which then ends with its threads' stacks
        ' (Mono writes them on SIGQUIT). A start whose title did not show is run once more (see Twice).
        Public Function WindowsAfter(ByVal args As String, Optional ByVal shown As String = Nothing) As String
            Dim wait = ""
            If shown IsNot Nothing Then
                IO.File.WriteAllText(Path.Combine(Folder, "shown.txt"), shown)
                wait = WaitLoop("xwininfo -root -tree > windows.txt; grep -qFf shown.txt windows.txt", otherwise:="kill -QUIT $!; sleep 2")
            End If
            Dim script = String.Format("mono ""{0}"" {1} > output.txt 2>&1 & sleep 25; xwininfo -root -tree > windows.txt; {2}kill $!", Exe, args, wait)
            Dim windows As String = Nothing
            Assert.True(Twice(Sub()
                                  Using p = Start("xvfb-run", "-a sh -c '" & script & "'")
                                      Assert.True(p.WaitForExit(150000), Path.GetFileName(Exe) & " was not stopped")
                                  End Using
                                  windows = Text("windows.txt")
                              End Sub, Function() shown Is Nothing OrElse (windows IsNot Nothing AndAlso windows.Contains(shown))), shown & " did not show" & Report)
            Return windows
        End Function

        ' Runs a start of the program, and runs it once more where it did not reach what was awaited; gives
        ' whether the last run reached it. Mono
        ' 6.8's HttpWebRequest awaits its request stream without ConfigureAwait(false): where the connection
        ' is not open yet, the rest of a web service call is posted to the calling thread's WinForms context.
        ' A program that calls a service on its UI thread then waits on itself until the call's timeout (a
        ' minute) and shows the call's error. On a busy machine this can hit any start that calls a service.
        Public Shared Function Twice(ByVal start As Action, ByVal reached As Func(Of Boolean)) As Boolean
            start()
            If reached() Then Return True
            start()
            Return reached()
        End Function

        ' For a failure's message: the end of the program's output (without log4net's complaints about its
        ' appenders) and the window titles of the run's last list.
        Public ReadOnly Property Report As String
            Get
                Dim output = String.Join(vbLf, If(Text("output.txt"), "").Split(ChrW(10)).Where(Function(l) Not l.Contains("log4net") AndAlso Not l.Contains("OutputDebugString")))
                Dim titles = System.Text.RegularExpressions.Regex.Matches(If(Text("windows.txt"), ""), """[^""]*""").Cast(Of System.Text.RegularExpressions.Match)().Select(Function(m) m.Value)
                Return String.Format("; output of {0}: {1}; windows: {2}", Path.GetFileName(Exe), output.Substring(Math.Max(0, output.Length - 6000)), String.Join(" ", titles))
            End Get
        End Property

        ' A shell loop that tries the condition once a second until it holds, for at most the given seconds;
        ' where the condition still fails then, the otherwise command runs.
        Public Shared Function WaitLoop(ByVal condition As String, Optional ByVal seconds As Integer = 90, Optional ByVal otherwise As String = Nothing) As String
            Dim tries = String.Format("for i in $(seq {0}); do {1} && break; sleep 1; done; ", seconds, condition)
            Return If(otherwise Is Nothing, tries, tries & String.Format("{0} || {{ {1}; }}; ", condition, otherwise))
        End Function

        Public Function Text(ByVal name As String) As String
            Dim file = Path.Combine(Folder, name)
            Return If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        End Function

        ' A registry key with string values in the file-backed store of Mono's registry that
        ' MONO_REGISTRY_PATH (HKLM) or HOME (HKCU) of the program points at.
        Public Shared Sub WriteRegistryKey(ByVal store As String, ByVal key As String, ByVal ParamArray values As String())
            Dim dir = Path.Combine(store, key.ToLowerInvariant().Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(dir)
            Dim xml = "<values>"
            For i = 0 To values.Length - 1 Step 2
                xml &= String.Format("<value name=""{0}"" type=""string"">{1}</value>", values(i), Security.SecurityElement.Escape(values(i + 1)))
            Next
            File.WriteAllText(Path.Combine(dir, "values.xml"), xml & "</values>")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(Folder, True)
        End Sub
    End Class

    ' The test classes that run the suite's programs run one after the other.
    <CollectionDefinition("SuitePrograms")>
    Public Class SuiteProgramsCollection
    End Class
End Namespace
