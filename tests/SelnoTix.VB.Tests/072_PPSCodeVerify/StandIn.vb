Namespace CodeVerify
    ' The stand-in back-end (stubs/ASWebServicesStandIn), started from its built exe on a free
    ' loopback port of its own for the tests of a class and stopped after them.
    Public Class StandIn
        Implements IDisposable

        Private m_Process As Diagnostics.Process
        Private m_Port As Integer

        Public Function Url(ByVal service As String) As String
            SyncLock Me
                If m_Process Is Nothing Then
                    Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
                    free.Start()
                    m_Port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
                    free.Stop()
                    Dim dir As New DirectoryInfo(Path.GetDirectoryName(GetType(StandIn).Assembly.Location))
                    While Not File.Exists(Path.Combine(dir.FullName, "SelnoTix.sln"))
                        dir = dir.Parent
                    End While
                    Dim exe = Path.Combine(dir.FullName, "stubs", "ASWebServicesStandIn", "bin", "Debug", "net48", "ASWebServicesStandIn.exe")
                    m_Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", """" & exe & """ " & m_Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
                    ' It writes its "listening" line once every service is hosted; the rest of its output is read on.
                    Dim line = m_Process.StandardOutput.ReadLine()
                    While line IsNot Nothing AndAlso Not line.Contains("listening")
                        line = m_Process.StandardOutput.ReadLine()
                    End While
                    Dim output As New Threading.Thread(Sub()
                                                           While m_Process.StandardOutput.ReadLine() IsNot Nothing
                                                           End While
                                                       End Sub) With {.IsBackground = True}
                    output.Start()
                End If
            End SyncLock
            Return "http://127.0.0.1:" & m_Port & "/" & service
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Process IsNot Nothing AndAlso Not m_Process.HasExited Then
                m_Process.Kill()
                m_Process.WaitForExit()
            End If
        End Sub
    End Class
End Namespace
