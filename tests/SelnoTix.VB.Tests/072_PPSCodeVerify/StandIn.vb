Imports System.Diagnostics
Imports System.Net.Sockets

Namespace CodeVerify
    ' The stand-in back-end on 127.0.0.1:8740 (stubs/ASWebServicesStandIn): used if running, else
    ' started from its built exe for the test run.
    Friend Module StandIn
        Private ReadOnly s_Lock As New Object()

        Public Function Url(ByVal service As String) As String
            SyncLock s_Lock
                If Not Listening() Then
                    Dim dir As New DirectoryInfo(Path.GetDirectoryName(GetType(StandIn).Assembly.Location))
                    While Not File.Exists(Path.Combine(dir.FullName, "SelnoTix.sln"))
                        dir = dir.Parent
                    End While
                    Dim exe = Path.Combine(dir.FullName, "stubs", "ASWebServicesStandIn", "bin", "Debug", "net48", "ASWebServicesStandIn.exe")
                    Dim p = Process.Start(New ProcessStartInfo("mono", """" & exe & """ 8740") With {.UseShellExecute = False})
                    AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not p.HasExited Then p.Kill()
                    For i = 1 To 100
                        If Listening() Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                End If
            End SyncLock
            Return "http://127.0.0.1:8740/" & service
        End Function

        Private Function Listening() As Boolean
            Try
                Using client As New TcpClient()
                    client.Connect("127.0.0.1", 8740)
                    Return True
                End Using
            Catch ex As SocketException
                Return False
            End Try
        End Function
    End Module
End Namespace
