Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Namespace SqlServerStandIn
    ' The SQL Server stand-in (stubs/SqlServerStandIn), started once for the test run on a free loopback port,
    ' its databases in a new temp folder; it stops when the test process ends. NewDatabase loads a part's schema script (GO-separated batches) into a
    ' database of its own; the tests insert their rows with parameterised SQL.
    Public Module SqlServer
        Private ReadOnly s_Lock As New Object()
        Private s_Process As Process
        Private s_Port As Integer
        Private s_Folder As String
        Private s_LocalhostProcess As Process

        Public ReadOnly Property RepoRoot As String
            Get
                Dim dir As New DirectoryInfo(Path.GetDirectoryName(GetType(SqlServer).Assembly.Location))
                While Not File.Exists(Path.Combine(dir.FullName, "SelnoTix.sln"))
                    dir = dir.Parent
                End While
                Return dir.FullName
            End Get
        End Property

        Public ReadOnly Property Port As Integer
            Get
                SyncLock s_Lock
                    If s_Process Is Nothing Then
                        Dim free As New TcpListener(IPAddress.Loopback, 0)
                        free.Start()
                        s_Port = CType(free.LocalEndpoint, IPEndPoint).Port
                        free.Stop()
                        s_Folder = Path.Combine(Path.GetTempPath(), "SqlServerStandIn-" & Guid.NewGuid().ToString("N"))
                        s_Process = Start(s_Port)
                    End If
                    Return s_Port
                End SyncLock
            End Get
        End Property

        ' For code that names its server "localhost" without a port: a second stand-in on SQL Server's own port 1433,
        ' over the same databases.
        Public Sub ServeOnLocalhost()
            SyncLock s_Lock
                If s_LocalhostProcess Is Nothing Then
                    Dim first = Port ' the first stand-in makes the folder
                    s_LocalhostProcess = Start(1433)
                End If
            End SyncLock
        End Sub

        ' The stand-in on a port over the databases of s_Folder; it stops with this test process, and the one that made the
        ' folder removes it.
        Private Function Start(ByVal onPort As Integer) As Process
            Dim exe = Path.Combine(RepoRoot, "stubs", "SqlServerStandIn", "bin", "Debug", "net48", "SqlServerStandIn.exe")
            Dim arguments = """" & exe & """ " & onPort & " """ & s_Folder & """ " & Process.GetCurrentProcess().Id
            Dim started = Process.Start(New ProcessStartInfo("mono", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            started.StandardOutput.ReadLine()
            Return started
        End Function

        Public Function ConnectionString(ByVal database As String) As String
            Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & database & ";User ID=standin;Password=standin"
        End Function

        Public Function NewDatabase(ByVal name As String, ParamArray scripts As String()) As String
            Return LoadDatabase(name & "_" & Guid.NewGuid().ToString("N").Substring(0, 8), scripts)
        End Function

        ' For code that names its catalog itself: the scripts are loaded into the database of that name.
        Public Function LoadDatabase(ByVal database As String, ParamArray scripts As String()) As String
            For Each script In scripts
                For Each batch In Regex.Split(File.ReadAllText(Path.Combine(RepoRoot, script)), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If batch.Trim().Length > 0 Then Execute(database, batch)
                Next
            Next
            Return database
        End Function

        ' Parameters as name, value pairs ("@Id", 1, "@Name", "EDDF", ...).
        Public Function Execute(ByVal database As String, ByVal sql As String, ParamArray parameters As Object()) As Integer
            Return Run(database, sql, parameters, Function(command) command.ExecuteNonQuery())
        End Function

        ' The first column of the first row, parameters as for Execute.
        Public Function Scalar(ByVal database As String, ByVal sql As String, ParamArray parameters As Object()) As Object
            Return Run(database, sql, parameters, Function(command) command.ExecuteScalar())
        End Function

        Private Function Run(Of T)(ByVal database As String, ByVal sql As String, ByVal parameters As Object(), ByVal action As Func(Of SqlCommand, T)) As T
            Using connection As New SqlConnection(ConnectionString(database))
                Using command As New SqlCommand(sql, connection)
                    For i = 0 To parameters.Length - 1 Step 2
                        command.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
                    Next
                    connection.Open()
                    Return action(command)
                End Using
            End Using
        End Function
    End Module
End Namespace
