Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

Namespace WinFormsPrograms
    ' What the tests of the Windows Forms programs (102, 103) share: the stand-in back-end on a free loopback port
    ' of its own, an X display (Xvfb) for the forms, and a PPS installation with its user in the registry.
    Public Module ProgramTestHost
        Private ReadOnly s_Lock As New Object()
        Private s_BackEnd As Process
        Private s_BackEndPort As Integer
        Private s_Display As Process

        Public ReadOnly Property RepoRoot As String
            Get
                Return SqlServerStandIn.SqlServer.RepoRoot
            End Get
        End Property

        Public Function BackEndUrl(ByVal service As String) As String
            SyncLock s_Lock
                If s_BackEnd Is Nothing Then
                    s_BackEndPort = FreePort()
                    Dim exe = Path.Combine(RepoRoot, "stubs", "ASWebServicesStandIn", "bin", "Debug", "net48", "ASWebServicesStandIn.exe")
                    s_BackEnd = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & s_BackEndPort) With {.UseShellExecute = False})
                    For i = 1 To 100
                        Try
                            Using client As New TcpClient("127.0.0.1", s_BackEndPort)
                                Exit For
                            End Using
                        Catch ex As SocketException
                            Threading.Thread.Sleep(100)
                        End Try
                    Next
                    AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, e) If Not s_BackEnd.HasExited Then s_BackEnd.Kill()
                End If
            End SyncLock
            Return "http://127.0.0.1:" & s_BackEndPort & "/" & service
        End Function

        ' The X display the forms draw on: the test run's own, or a new Xvfb.
        Public Function Display() As String
            SyncLock s_Lock
                If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
                    s_Display = Process.Start(New ProcessStartInfo("Xvfb", "-displayfd 1 -nolisten tcp") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                    Dim number = s_Display.StandardOutput.ReadLine().Trim()
                    For i = 1 To 100
                        If File.Exists("/tmp/.X11-unix/X" & number) Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                    Environment.SetEnvironmentVariable("DISPLAY", ":" & number)
                    AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, e) If Not s_Display.HasExited Then s_Display.Kill()
                End If
                Return Environment.GetEnvironmentVariable("DISPLAY")
            End SyncLock
        End Function

        Private Function FreePort() As Integer
            Dim free As New TcpListener(IPAddress.Loopback, 0)
            free.Start()
            Dim port = CType(free.LocalEndpoint, IPEndPoint).Port
            free.Stop()
            Return port
        End Function

        ' A PPS installation as the installer leaves it (HKLM/HKCU SOFTWARE\SELNOTIX), with the stand-in's users
        ' pilot1 (account PPS-DEMO, current) and dispatch1 (PPS-CARGO). Returns its folder data folder.
        Public Function InstallPPS() As String
            Display()
            Dim folder = Path.Combine(Path.GetTempPath(), "pps-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Path.Combine(folder, "EGLL"))
            Using root = Registry.LocalMachine.CreateSubKey("SOFTWARE\SELNOTIX")
                root.SetValue("CurrentVersion", "8.0")
                Using installRoot = root.CreateSubKey("8.0\InstallRoot")
                    installRoot.SetValue("SharedDataPath", folder)
                End Using
                Dim nav = root.CreateSubKey("8.0\Common\NAV2\1")
                nav.SetValue("Name", "2401")
                nav.SetValue("ConnectionString", "Data Source=.")
                nav.SetValue("ValidFrom", "2024-01-25")
                nav.SetValue("ValidTo", "2024-02-21")
                Dim border = root.CreateSubKey("8.0\Common\Border\1")
                border.SetValue("Name", "World")
                border.SetValue("ConnectionString", "Data Source=.")
                border.SetValue("ValidFrom", "2020-01-01")
                For Each account In {"1;PPS-DEMO", "2;PPS-CARGO"}
                    Using key = root.CreateSubKey("Accounts\" & account.Split(";"c)(0))
                        key.SetValue("Name", account.Split(";"c)(1))
                        key.SetValue("ICAO_ID", "EGLL")
                    End Using
                Next
                nav.Close()
                border.Close()
                root.Flush()
            End Using
            Using users = Registry.CurrentUser.CreateSubKey("SOFTWARE\SELNOTIX\Users")
                users.SetValue("CurrentUser", "1")
                For Each user In {"1;pilot1;secret1", "2;dispatch1;secret3"}
                    Dim fields = user.Split(";"c)
                    Using key = users.CreateSubKey(fields(0))
                        key.SetValue("UserName", fields(1))
                        key.SetValue("Password", "#" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(fields(2))))
                        key.SetValue("CurrentAccount", fields(0))
                    End Using
                Next
                users.Flush()
            End Using
            Return folder
        End Function

        Public Sub UninstallPPS(ByVal folder As String)
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\SELNOTIX", False)
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\SELNOTIX\Users", False)
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Sub

        ' A copy of a built program whose .exe.config points every back-end endpoint at the test's stand-in.
        Public Function ProgramCopy(ByVal part As String, ByVal exe As String) As String
            Dim source = Path.Combine(RepoRoot, part, "src", "bin", "Debug", "net48")
            Dim target = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(exe) & "-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(target)
            For Each file In Directory.GetFiles(source)
                IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
            Next
            Dim settings = IO.File.ReadAllText(Path.Combine(RepoRoot, "stubs", "ASWebServicesStandIn", "appSettings.config")).Replace("http://127.0.0.1:8740/", BackEndUrl(""))
            IO.File.WriteAllText(Path.Combine(target, "appSettings.config"), settings)
            Dim config = Path.Combine(target, exe & ".config")
            IO.File.WriteAllText(config, Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(config), "appSettings file=""[^""]*""", "appSettings file=""appSettings.config"""))
            Return Path.Combine(target, exe)
        End Function

        ' The endpoints in this process's app settings, as a program's .exe.config gives them, at the test's stand-in.
        ' (Mono's configuration system keeps the loaded configuration and hands out a new copy of its app settings on
        ' each read, so the keys go into that configuration.)
        Public Sub PointAppSettingsAtBackEnd()
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Instance
            Dim system = GetType(Global.System.Configuration.ConfigurationManager).GetProperty("ConfigurationSystem", flags).GetValue(Nothing)
            Dim config = CType(system.GetType().GetProperty("Configuration", flags).GetValue(system), Global.System.Configuration.Configuration)
            For Each key In {"ControlPanelService", "CrewBriefingUserService", "CustomerCodeService", "AMEXSYService"}
                config.AppSettings.Settings.Remove(key & "EndpointAddress")
                config.AppSettings.Settings.Add(key & "EndpointAddress", BackEndUrl(key))
            Next
        End Sub

        ' Each dialog or message box that opens on top of the form is handed to onBox and then closed, unless
        ' onBox closed it already (checked every 100 ms while the test thread waits in the dialog's loop).
        Public Sub HandleDialogs(ByVal form As Windows.Forms.Form, ByVal onBox As Action(Of Windows.Forms.Form))
            Dim timer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each box In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) f IsNot form AndAlso f.Modal).ToList()
                                           onBox(box)
                                           If Not box.IsDisposed AndAlso box.Visible Then box.Close()
                                       Next
                                   End Sub
            timer.Start()
            AddHandler form.Disposed, Sub() timer.Dispose()
        End Sub

        ' What a dialog says: a message box's text and caption, else the window's title.
        Public Function DialogText(ByVal box As Windows.Forms.Form) As String
            Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Return If(text Is Nothing, box.Text, box.Text & ": " & CStr(text.GetValue(box)))
        End Function

        ' Starts a program copy on the display.
        Public Function StartProgram(ByVal exe As String, ByVal arguments As String) As ProgramRun
            Display()
            Return New ProgramRun(exe, arguments)
        End Function
    End Module

    ' A PPS installation (InstallPPS) for the tests of a class: the settings managers keep the registry keys they
    ' read, so the installation stays until the class's tests are done.
    Public Class InstalledPPS
        Implements IDisposable

        Public ReadOnly Property Folder As String = InstallPPS()

        Public Sub Dispose() Implements IDisposable.Dispose
            UninstallPPS(Folder)
        End Sub
    End Class

    ' A running program. Mono prints the stacks of its threads on SIGQUIT: WaitsIn tells where the program's main
    ' thread stands, e.g. in a message box that a method opened.
    Public Class ProgramRun
        Implements IDisposable

        Private ReadOnly m_Process As Process
        Private ReadOnly m_Output As New Text.StringBuilder()

        Public Sub New(ByVal exe As String, ByVal arguments As String)
            Dim info As New ProcessStartInfo("mono", "--debug """ & exe & """ " & arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Path.GetDirectoryName(exe)}
            m_Process = New Process With {.StartInfo = info}
            AddHandler m_Process.OutputDataReceived, Sub(s, e)
                                                         SyncLock m_Output
                                                             m_Output.AppendLine(e.Data)
                                                         End SyncLock
                                                     End Sub
            m_Process.Start()
            m_Process.BeginOutputReadLine()
        End Sub

        ' True once the main thread's stack holds both frames (e.g. "MessageBox.Show" called from
        ' "ValmeTo.Form1.LoadAmexyControl"), asked every second up to the timeout.
        Public Function WaitsIn(ByVal frame As String, ByVal caller As String, ByVal seconds As Integer) As Boolean
            For i = 1 To seconds
                Threading.Thread.Sleep(1000)
                If m_Process.HasExited Then Return False
                Process.Start(New ProcessStartInfo("kill", "-QUIT " & m_Process.Id) With {.UseShellExecute = False}).WaitForExit()
                Threading.Thread.Sleep(500)
                SyncLock m_Output
                    Dim text = m_Output.ToString()
                    Dim at = text.IndexOf(frame, StringComparison.Ordinal)
                    If at >= 0 AndAlso text.IndexOf(caller, at, StringComparison.Ordinal) > at Then Return True
                End SyncLock
            Next
            Return False
        End Function

        Public ReadOnly Property Output As String
            Get
                SyncLock m_Output
                    Return m_Output.ToString()
                End SyncLock
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not m_Process.HasExited Then m_Process.Kill()
            m_Process.WaitForExit()
        End Sub
    End Class
End Namespace
