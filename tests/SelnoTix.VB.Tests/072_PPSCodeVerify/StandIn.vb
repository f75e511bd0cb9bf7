Imports System.Diagnostics
Imports System.Net.Sockets

Namespace CodeVerify
    ' The stand-in back-end on 127.0.0.1:8740 (stubs/ASWebServicesStandIn): used if running, else
    ' started from its built exe for the tests of a class and stopped after them.
    Public Class StandIn
        Implements IDisposable

        Private m_Process As Process

        Public Function Url(ByVal service As String) As String
            SyncLock Me
                If Not Listening() Then
                    Dim dir As New DirectoryInfo(Path.GetDirectoryName(GetType(StandIn).Assembly.Location))
                    While Not File.Exists(Path.Combine(dir.FullName, "SelnoTix.sln"))
                        dir = dir.Parent
                    End While
                    Dim exe = Path.Combine(dir.FullName, "stubs", "ASWebServicesStandIn", "bin", "Debug", "net48", "ASWebServicesStandIn.exe")
                    m_Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ 8740") With {.UseShellExecute = False})
                    For i = 1 To 100
                        If Listening() Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                End If
            End SyncLock
            Return "http://127.0.0.1:8740/" & service
        End Function

        Private Shared Function Listening() As Boolean
            Try
                Using client As New TcpClient()
                    client.Connect("127.0.0.1", 8740)
                    Return True
                End Using
            Catch ex As SocketException
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Process IsNot Nothing AndAlso Not m_Process.HasExited Then
                m_Process.Kill()
                m_Process.WaitForExit()
            End If
        End Sub
    End Class
End Namespace
