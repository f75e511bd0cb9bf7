' Wraps one SqlConnection and one reusable SqlCommand for running text or stored-procedure SQL.
' The constructors take either a literal connection string or a setting name. GetConnection
' resolves it through GetDBConnectInfo, appends application-name and connect-timeout keywords, and
' opens the connection before the constructor returns. The Execute methods and GetParameter all
' share that connection and command, so a command type and parameters set earlier carry into later
' calls. Failures are rethrown wrapped in exceptions whose messages name the failing step, while
' Close and Dispose swallow errors.
Imports System.Data.SqlClient

Public Class clsSQLConnection
    Implements IDisposable

#Region "Private"
    Private _setting As String
    Private _connectString As String = ""
    Private _SQLConn As SqlConnection
    Private _SQLCommandType As CommandType = CommandType.Text
    Private _SQLCommandText As String
    Private _Cmd As SqlClient.SqlCommand
    ''' <summary>
    ''' In seconds, this is used both as the connect-timeout fallback and as the CommandTimeout that
    ''' every Execute method sets.
    ''' </summary>
    Private DefaultTimeOut As Integer = 120
    ''' <summary>
    ''' A value of 0 or less means DefaultTimeOut is used for the connect timeout; it does not
    ''' affect command timeouts.
    ''' </summary>
    Protected _timeOut As Integer
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Leaves SQLConn as Nothing, so the caller must assign SQLConn before any Execute call.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal strSetting As String)
        InitConnection(strSetting, 0)
    End Sub

    Public Sub New(ByVal strSetting As String, ByVal TimeOut As Integer)
        InitConnection(strSetting, TimeOut)
    End Sub


    ''' <summary>
    ''' Runs from both string constructors, so the connection is already open, or an exception has
    ''' been thrown, by the time construction finishes.
    ''' </summary>
    Private Sub InitConnection(ByVal strSetting As String, ByVal TimeOut As Integer)
        _timeOut = TimeOut

        ' The case-insensitive keyword pairs decide between a literal connection string and a
        ' setting name; for example, "Data Source=x;Initial Catalog=y" is used directly, while
        ' "MainDb" becomes Setting and is looked up.
        If strSetting.ToLower.IndexOf("server=") >= 0 And strSetting.ToLower.IndexOf("database=") >= 0 Then
            'if string look like a connectString,
            'then use the string as Me.ConnectString
            ConnectString = strSetting
        ElseIf strSetting.ToLower.IndexOf("data source=") >= 0 And strSetting.ToLower.IndexOf("initial catalog=") >= 0 Then
            'if string look like a connectString,
            'then use the string as Me.ConnectString
            ConnectString = strSetting
        ElseIf strSetting.ToLower.IndexOf("data source=") >= 0 And strSetting.ToLower.IndexOf("attachdbfilename=") >= 0 Then
            'if string look like a connectString,
            'then use the string as Me.ConnectString
            ConnectString = strSetting
        ElseIf strSetting.ToLower.IndexOf("server=") >= 0 And strSetting.ToLower.IndexOf("attachdbfilename=") >= 0 Then
            'if string look like a connectString,
            'then use the string as Me.ConnectString
            ConnectString = strSetting
        Else
            'Update setting, and try get connection string from setting
            Setting = strSetting
        End If

        GetConnection()
    End Sub


#End Region

#Region "Properties"

    Property Setting() As String
        Get
            Return _setting
        End Get
        Set(ByVal value As String)
            _setting = value
        End Set
    End Property

    Property ConnectString() As String
        Get
            Return _connectString
        End Get
        Set(ByVal value As String)
            _connectString = value
        End Set
    End Property

    Property SQLConn() As SqlConnection
        Get
            Return _SQLConn
        End Get
        Set(ByVal value As SqlConnection)
            _SQLConn = value
        End Set
    End Property

    Public Property SQLCommandType() As CommandType
        Get
            Return _SQLCommandType
        End Get
        Set(ByVal Value As CommandType)
            ' The command is created on demand so that the type can be stored on it even before
            ' any SQL has been given.
            If IsNothing(Cmd) Then Cmd = New SqlClient.SqlCommand
            _SQLCommandType = Value
            Cmd.CommandType = _SQLCommandType
        End Set
    End Property

    Public Property Cmd() As SqlClient.SqlCommand
        Get
            Return _Cmd
        End Get
        Set(ByVal Value As SqlClient.SqlCommand)
            _Cmd = Value
            ' A newly assigned command takes on the stored type (Text by default); assigning
            ' Nothing throws here.
            _Cmd.CommandType = SQLCommandType
        End Set
    End Property

    Public ReadOnly Property Parameters() As SqlClient.SqlParameterCollection
        Get
            ' The shared command is created lazily so that parameters can be added before any
            ' Execute call.
            If Cmd Is Nothing Then Cmd = New SqlClient.SqlCommand
            Return Cmd.Parameters
        End Get
    End Property

    Public Property SQLCommandText() As String
        Get
            Return _SQLCommandText
        End Get
        Set(ByVal Value As String)
            _SQLCommandText = Value
        End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Builds a fresh SqlConnection each time it runs; the Execute methods call it again after
    ''' disposing a connection whose ConnectionString is empty.
    ''' </summary>
    Protected Sub GetConnection()
        Dim LastStep As String = String.Empty
        Try

            LastStep = "Creating the Connection object"

            'Create a new SQLConnection
            SQLConn = New SqlClient.SqlConnection

            'Get the Connectionstring
            LastStep = "Getting the connection string"
            GetDBConnectInfo()

            If Me.ConnectString = "" Then
                'ups, had problems getting the connection string
                LastStep = "Me.ConnectString is empty"

            Else

                LastStep = "Setting Me.SQLConn.ConnectionString"
                Me.SQLConn.ConnectionString = Me.ConnectString
                ' This is an ordinal, case-sensitive substring check, so the application name is
                ' appended only when the exact text "Application Name" is absent.
                If Me.ConnectString.IndexOf("Application Name") < 0 Then
                    Me.SQLConn.ConnectionString = Me.ConnectString & ";Application Name=Fastrouting"
                End If

                ' With _timeOut 30 this appends ";Connect Timeout=30"; with 0 it appends ";Connect
                ' Timeout=120".
                If SQLConn.ConnectionString.IndexOf("Connect Timeout") < 0 Then
                    If _timeOut > 0 Then
                        SQLConn.ConnectionString &= ";Connect Timeout=" & _timeOut.ToString
                    Else
                        SQLConn.ConnectionString &= ";Connect Timeout=" & DefaultTimeOut.ToString
                    End If
                End If

                'Open the connection
                LastStep = "Opening the connection (Me.SQLConn.Open)"
                SQLConn.Open()
            End If

        Catch ex As Exception
            ' LastStep records how far the method got. For example, when no string is found the
            ' chain reads "Getting the connection string", then the inner lookup step, then
            ' "Connection string is missing (name)".
            Throw New Exception("PPSData - clsSQLConnection - " & LastStep, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lookup runs only when InitConnection did not already take the argument as a literal
    ''' connection string.
    ''' </summary>
    Private Sub GetDBConnectInfo()
        Dim LastStep As String = String.Empty
        Try
            LastStep = "Trying to get connection string"

            ' Lookup order is an explicit ConnectString first, then SelnoTixSettings, then the
            ' local-machine app var. Errors in either lookup are swallowed so the next source is
            ' tried.
            If ConnectString = "" Then
                LastStep = "Me.ConnectString is empty"

                'Get connection string from Setting (1)
                Try
                    LastStep = "Trying to get connection string from Me.Setting using CStrings.GetAppVar"
                    ' A Nothing result compares equal to "" in VB, so it falls through to the next
                    ' source just as an empty one does.
                    ConnectString = SelnoTixSettings.GetSelnoTixSetting(Setting)
                Catch
                End Try

                'Get connection string from Setting (2)
                If ConnectString = "" Then
                    LastStep = "Me.ConnectString is empty"
                    Try
                        LastStep = "Trying to get connection string from Me.Setting using SELNOTIX.ASAppVars.GetAppVar"
                        ConnectString = CStr(MSettingsManager.Instance().GetLocalMachineAppVarSetting(Setting, ""))
                    Catch
                    End Try
                End If

            End If

            'Check
            If ConnectString = "" Then
                ' Reached when both lookups return nothing or throw; the message includes the
                ' setting name to help trace the missing key.
                Throw New Exception("Connection string is missing (" & Setting & ")")
            End If

        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLConnection - " & LastStep, ex)
        End Try
    End Sub

    Public Function ExecuteScalar(ByVal strSQLText As String) As Object
        Try

            If Cmd Is Nothing Then Cmd = New SqlClient.SqlCommand
            Cmd.CommandText = strSQLText
            ' The command timeout is always DefaultTimeOut, whatever timeout was passed to the
            ' constructor.
            Cmd.CommandTimeout = DefaultTimeOut

            ' An empty ConnectionString causes the connection to be disposed and rebuilt with
            ' GetConnection, which also reopens it.
            If SQLConn.ConnectionString = "" Then SQLConn.Dispose() : GetConnection()
            Cmd.Connection = SQLConn

            ' This reopens a connection that was closed by Close or by a reader opened with
            ' CommandBehavior.CloseConnection.
            If SQLConn.State <> ConnectionState.Open Then SQLConn.Open()
            Return Cmd.ExecuteScalar

        Catch ex As Exception
            Throw New Exception("ExecuteScalar failed", ex)
        End Try
    End Function

    ''' <summary>
    ''' Only DBNull is replaced; when the query returns no rows, ExecuteScalar returns Nothing, and
    ''' that passes through unchanged.
    ''' </summary>
    Public Function ExecuteScalar(ByVal strSQLText As String, ByVal ValueIfNull As Object) As Object
        Try
            Dim res As Object = ExecuteScalar(strSQLText)
            If TypeOf res Is DBNull Then
                Return ValueIfNull
            End If
            Return res
        Catch ex As Exception
            Throw New Exception("ExecuteScalar failed", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the affected-row count reported by ADO.NET. Parameters added earlier remain on the
    ''' shared command.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal strSQLText As String) As Integer
        Try
            If Cmd Is Nothing Then Cmd = New SqlClient.SqlCommand
            Cmd.CommandText = strSQLText
            Cmd.CommandTimeout = DefaultTimeOut
            If SQLConn.ConnectionString = "" Then SQLConn.Dispose() : GetConnection()
            Cmd.Connection = SQLConn
            If SQLConn.State <> ConnectionState.Open Then SQLConn.Open()
            Return Cmd.ExecuteNonQuery
        Catch ex As Exception
            Throw New Exception("ExecuteNonQuery failed", ex)
        End Try
    End Function

    ''' <summary>
    ''' The reader keeps the shared connection busy; passing CommandBehavior.CloseConnection makes
    ''' closing the reader close SQLConn, which the next call reopens.
    ''' </summary>
    Public Function ExecuteReader(ByVal strSQLText As String, ByVal Behaviour As CommandBehavior) As SqlDataReader
        Try
            If Cmd Is Nothing Then Cmd = New SqlClient.SqlCommand
            Cmd.CommandText = strSQLText
            Cmd.CommandTimeout = DefaultTimeOut
            If SQLConn.ConnectionString = "" Then SQLConn.Dispose() : GetConnection()
            Cmd.Connection = SQLConn
            If SQLConn.State <> ConnectionState.Open Then SQLConn.Open()
            Return Cmd.ExecuteReader(Behaviour)
        Catch ex As Exception
            Throw New Exception("ExecuteReader failed", ex)
        End Try
    End Function


    ''' <summary>
    ''' All overloads end here, adding to the one shared command, so parameters accumulate across
    ''' calls until Cmd is replaced.
    ''' </summary>
    Public Sub AddParameter(ByVal SQLParam As SqlParameter)
        If Cmd Is Nothing Then Cmd = New SqlClient.SqlCommand
        Cmd.Parameters.Add(SQLParam)
    End Sub

    Public Sub AddParameter(ByVal Direction As ParameterDirection, ByVal Name As String, ByVal Value As Object)
        Dim Param As New SqlParameter
        Param.Direction = Direction
        Param.ParameterName = Name
        Param.Value = Value
        AddParameter(Param)
    End Sub

    Public Sub AddParameter(ByVal Direction As ParameterDirection, ByVal Name As String, ByVal Type As SqlDbType)
        Dim Param As New SqlParameter
        Param.Direction = Direction
        Param.ParameterName = Name
        Param.SqlDbType = Type
        AddParameter(Param)
    End Sub

    Public Sub AddParameter(ByVal Direction As ParameterDirection, ByVal Name As String, ByVal Type As SqlDbType, ByVal Value As Object)
        Dim Param As New SqlParameter
        Param.Direction = Direction
        Param.ParameterName = Name
        Param.SqlDbType = Type
        Param.Value = Value
        AddParameter(Param)
    End Sub

    Public Sub AddParameter(ByVal Direction As ParameterDirection, ByVal Name As String)
        Dim Param As New SqlParameter
        Param.Direction = Direction
        Param.ParameterName = Name
        AddParameter(Param)
    End Sub

    ''' <summary>
    ''' Runs SQLCommandText rather than an argument, discarding the scalar result. It returns the
    ''' SqlParameter object itself, so callers read .Value, typically for an Output parameter added
    ''' beforehand.
    ''' </summary>
    Public Function GetParameter(ByVal ParameterName As String) As Object
        Try
            If IsNothing(Cmd) Then Cmd = New SqlClient.SqlCommand
            ' Unlike the Execute methods, this sets no CommandTimeout and does not rebuild a
            ' connection with an empty string, so it depends on the state earlier calls left.
            Cmd.CommandText = SQLCommandText
            Cmd.Connection = SQLConn
            If SQLConn.State <> ConnectionState.Open Then SQLConn.Open()
            Cmd.ExecuteScalar()
            Return Cmd.Parameters(ParameterName)
        Catch ex As Exception
            Throw New Exception("GetParameter failed", ex)
        End Try
    End Function

    ''' <summary>
    ''' Errors are swallowed, including when SQLConn is Nothing, so Close can be called on any
    ''' instance.
    ''' </summary>
    Public Sub Close()
        Try
            SQLConn.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The connection is closed before it is disposed, then the command is disposed; any exception
    ''' is swallowed, so disposal never throws to the caller.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            If Not (SQLConn Is Nothing) Then
                SQLConn.Close()
                SQLConn.Dispose()
            End If
            If Not (Cmd Is Nothing) Then
                Cmd.Dispose()
            End If
        Catch
        End Try
    End Sub

#End Region

End Class
