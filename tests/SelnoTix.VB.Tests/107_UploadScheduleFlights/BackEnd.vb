Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

Namespace SuitePrograms
    ' The stand-in back-end (stubs/ASWebServicesStandIn) of a test class, started from its built exe
    ' on a free loopback port with a copy of its data folder, so that what it keeps of the calls
    ' (data/records) is the class's own; stopped after the class.
    Public Class BackEnd
        Implements IDisposable

        Private ReadOnly m_Process As Process
        Public ReadOnly Port As Integer
        Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "backend-" & Guid.NewGuid().ToString("N"))

        Public Sub New()
            Dim folder = Path.Combine(SqlServerStandIn.SqlServer.RepoRoot, "stubs", "ASWebServicesStandIn", "bin", "Debug", "net48")
            Directory.CreateDirectory(DataFolder)
            For Each file In Directory.GetFiles(Path.Combine(folder, "data"))
                IO.File.Copy(file, Path.Combine(DataFolder, Path.GetFileName(file)))
            Next
            Dim free As New TcpListener(IPAddress.Loopback, 0)
            free.Start()
            Port = CType(free.LocalEndpoint, IPEndPoint).Port
            free.Stop()
            m_Process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(folder, "ASWebServicesStandIn.exe"), Port, DataFolder)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' It writes its "listening" line once every service is hosted; the rest of its output is read on.
            Dim listening = m_Process.StandardOutput.ReadLine()
            Assert.True(listening IsNot Nothing, "the stand-in back-end ended at its start, with exit code " & If(m_Process.WaitForExit(5000), m_Process.ExitCode.ToString(), "?"))
            Dim output As New Threading.Thread(Sub()
                                                   While m_Process.StandardOutput.ReadLine() IsNot Nothing
                                                   End While
                                               End Sub) With {.IsBackground = True}
            output.Start()
        End Sub

        Public Function Url(ByVal service As String) As String
            Return "http://127.0.0.1:" & Port & "/" & service
        End Function

        ' A program's settings that point the endpoints of the services at the stand-in.
        Public Function Endpoints(ByVal ParamArray services As String()) As String()
            Return services.SelectMany(Function(service) {service & "EndpointAddress", Url(service)}).ToArray()
        End Function

        ' A user of the stand-in's users.txt (login;password;account;first name;last name;...), added once.
        Public Sub AddUser(ByVal ParamArray fields As String())
            Dim users = Path.Combine(DataFolder, "users.txt")
            If Not File.ReadAllText(users).Contains(fields(0) & ";") Then
                File.AppendAllText(users, Environment.NewLine & String.Join(";", fields) & Environment.NewLine)
            End If
        End Sub

        ' The file in which the stand-in keeps what it was sent under the name.
        Public Function Record(ByVal name As String) As String
            Return Path.Combine(DataFolder, "records", name)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not m_Process.HasExited Then m_Process.Kill()
            m_Process.WaitForExit(10000)
            Directory.Delete(DataFolder, True)
        End Sub
    End Class
End Namespace
