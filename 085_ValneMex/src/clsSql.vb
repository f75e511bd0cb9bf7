' Wraps SQL Server access for the rest of the program, running a query, a table fetch, a non-query
' command or a scalar lookup against a list of servers and moving on to another server when one
' cannot be reached. Each public method runs the same loop: build a connection string from
' My.Settings.SqlConnectionString with a server name and Port, open it on a helper thread that is
' given three seconds, run the work, close the connection and remember the server that answered in
' _activeServer. Later calls go straight to that remembered server. If it stops answering, it is
' cleared and the list is walked again from its first entry. Errors met while connecting or
' running the work are caught rather than thrown, and each method returns a fallback value
' (Nothing, 0, String.Empty or the DataSet as it stands). Callers learn what happened through
' LastError and AllServersDown, which every call resets before it starts.
Imports System.Threading

Imports System.Data.SqlClient
''' <summary>
''' The only state carried from one call to the next is the remembered server in _activeServer. A
''' new SqlConnection is created for every attempt and is closed before the method returns.
''' </summary>
Friend Class clsSql
    'The new SQL server config class' primary function is the DataAccessLayer... it just abstracts away
    'connections away from what's going on. You can run a query, and it hides all the connection junk

    'Allows you to set the port number to something other than the default, if needed. By default,
    'this is 2475, which is a random default port we selected from previous projects
    Public Property Port() As Integer
        Get
            Return _port
        End Get
        Set(ByVal value As Integer)
            _port = value
        End Set
    End Property
    ''' <summary>
    ''' Passed as the second format argument, after the server name, when the connection string is
    ''' built. Every attempt builds the string anew, so a change here takes effect on the next
    ''' attempt.
    ''' </summary>
    Dim _port As Integer = 2475

    ''' <summary>
    ''' Lock taken by RunQuery, both GetTable overloads and both RunCommand overloads. Only one of
    ''' them can run at a time, because each writes _dbConnection, _connectionString, _activeServer,
    ''' LastError and bAllServersDown.
    ''' </summary>
    Dim CriticalObject As New Object

    'This class begins copeing with failovers right here. A failover happens when the current server
    'is not responding. The class will hang and throw an exception. The class will then attempt to connect to
    'each server sequentially in the Servers variable. The first that responds will become the new active
    'server and communications will resume.

    'Since this app runs as fast as possible, and we fall back to slower servers only on failures, most of the time
    'We assume that the first best server has won. This can be changed later

    'The 'active server' is blank if we have to reset it during a server fault, or if we have never connected to
    'it before.

    Public ReadOnly Property Server() As String
        Get
            Return sServer
        End Get
    End Property
    Dim sServer As String = String.Empty

    Public ReadOnly Property AllServersDown() As Boolean
        Get
            Return bAllServersDown
        End Get
    End Property
    ''' <summary>
    ''' Set to True only when a call has tried every server without success. It is cleared at the
    ''' start of every call, so it describes only the most recent call.
    ''' </summary>
    Dim bAllServersDown As Boolean = False   'Indicates if all servers are down
    ''' <summary>
    ''' Server that last answered. It is empty before the first success and again right after the
    ''' remembered server fails. While it is set, the methods connect to it alone; they walk
    ''' _servers only while it is empty.
    ''' </summary>
    Private _activeServer As String = String.Empty   'Working server

	''' <summary>
	''' As the default property it can be read as obj(True) or obj(False). With maskIP False the
	''' stored name comes back exactly as it is.
	''' </summary>
	Public readonly default Property ActiveServer(ByVal maskIP as Boolean) as String
		get
			if not maskIP then Return _activeServer 

			Dim retVal as String = _activeServer
			if retVal <> String.Empty then
				Dim Parts()as String = retVal.Split("."c)
				if Parts.Length = 4 then
					Parts(2) = StrDup(Parts(2).Length, ChrW(9632))
					retVal = Join(Parts, ".")
				end if
			End If
			Return RetVal
		end get
	End Property

    ''' <summary>
    ''' Holds the same list object the constructor received. Edits made by the caller, or made
    ''' through Servers, are seen by the next attempt, and the list order is the order in which
    ''' servers are tried.
    ''' </summary>
    Private _servers As List(Of String)  'The servers this object will rotate through
    Public ReadOnly Property Servers() As List(Of String)
        Get
            Return _servers
        End Get
       
    End Property   'The servers this object will rotate through

    Private _lastError As String = String.Empty 'The last error that occurred. Checked after all functions.

    Public Property LastError() As String

        Get
            Return _lastError
        End Get
        Set(ByVal value As String)
            _lastError = value
            ' Only non-empty messages go to basUdp.dbg.Log. The reset at the start of a call is
            ' therefore not logged, but the message of every failed attempt during a failover walk
            ' is.
            If value <> String.Empty Then
                basUdp.dbg.Log(_lastError)
            End If
        End Set
    End Property

    Dim _connectionString As String = String.Empty
    ''' <summary>
    ''' Set to a new SqlConnection on every attempt and read by ConnectThread. It has to be a field,
    ''' not a local, because the helper thread takes no argument.
    ''' </summary>
    Dim _dbConnection As SqlConnection = Nothing

    'Takes a list of servers, and prepares to start querying
    Public Sub New(ByVal servers As List(Of String))
        ' Keeps a reference to the list, not a copy. With an empty list, indexing _servers(0)
        ' throws inside the Try, so a call ends with AllServersDown set unless a remembered server
        ' answers.
        _servers = servers
    End Sub

    'Runs the specified query against the specified servers failovers will occur automatically
    Public Function RunQuery(ByVal QueryString As String) As DataSet
        SyncLock CriticalObject
            Dim qResults As DataSet = New DataSet

            Dim bFirstTimeThrough As Boolean = True 'The first time through, we want to query the active server.Once it fails, we'll clear it out.
            LastError = String.Empty
            bAllServersDown = False

            ' Index into _servers. It is used only while _activeServer is empty, and it restarts
            ' at 0 when a remembered server fails.
            Dim q As Integer = 0
            While True
                Do   'Try all servers sequentially when one fails
                    Try
                        If _activeServer = String.Empty Then
                            ' The server name fills the first format argument and Port the second.
                            ' A remembered server takes priority over the list entry at q.
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _servers(q), _port)
                        Else
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _activeServer, _port)
                        End If


                        _dbConnection = New SqlConnection(_connectionString)

                        ' Open runs on its own thread so that the wait can be capped. Join returns
                        ' after 3000 ms whether or not Open has finished, and a connection that is
                        ' not Open by then counts as a failed server.
                        Dim t As New Thread(New ThreadStart(AddressOf ConnectThread))
                        t.Start()

                        t.Join(3000)
                        t = Nothing

                        ' Reaching Open here means the server answered within the time limit. From
                        ' this point, any exception belongs to the query itself and not to the
                        ' connection.
                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            Dim da As SqlDataAdapter = New SqlDataAdapter(QueryString, _dbConnection)
                            da.Fill(qResults)

                            _dbConnection.Close()

                            ' Only a server found by walking the list is recorded. When the
                            ' remembered server answered, it is already stored.
                            If _activeServer = String.Empty Then
                                _activeServer = _servers(q)
                            End If

                            Return qResults
                        Else
                            ' The failed connection is dropped, and the throw below sends control
                            ' into the Catch, which handles the failover. A timeout and a refused
                            ' connection therefore take the same path.
                            _dbConnection = Nothing

                            If _activeServer = String.Empty Then
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _servers(q))
                            Else
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _activeServer)
                            End If
                        End If
                    Catch ex As Exception
                        LastError = ex.Message

                        ' If the connection is still open inside the Catch, the server answered
                        ' and Fill failed. No other server is tried. The DataSet is returned as
                        ' Fill left it, and LastError is overwritten with the shutdown message
                        ' after the real error has been logged.
                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            _dbConnection.Close()
                            LastError = "Cannot Open Connection, Shutdown!"
                            Return qResults
                        End If

                        ' A remembered server that fails is forgotten, and once per call the walk
                        ' restarts at index 0. Example with servers A, B, C and B remembered: B
                        ' fails, then A, B and C are tried in turn, and C becomes the remembered
                        ' server if it answers.
                        If _activeServer <> String.Empty Then
                            _activeServer = String.Empty

                            If bFirstTimeThrough Then
                                bFirstTimeThrough = False
                                q = 0
                                ' Continue While leaves the Do loop and enters it again with q at
                                ' 0 and _activeServer empty, so the next attempt uses _servers(0).
                                ' bFirstTimeThrough is already False, so a second restart cannot
                                ' happen in the same call.
                                Continue While
                            End If
                        End If

                    End Try
                    ' Every path that reaches this point has gone through the Catch, which sets
                    ' LastError. In practice the walk therefore stops when q reaches
                    ' _servers.Count.
                    q += 1
                Loop While LastError <> String.Empty AndAlso q < _servers.Count

                Exit While
            End While

            ' Reached only when no server could be opened within the time limit. Fill never ran on
            ' this path, so the DataSet comes back empty.
            bAllServersDown = True
            LastError = "All servers are down"
            Return qResults
        End SyncLock
    End Function

    'Runs the specified query against the specified servers failovers will occur automatically
    Public Function GetTable(ByVal QueryString As String) As DataTable
        ' Same failover loop as RunQuery, but only the first result table is returned, or Nothing
        ' when the query produced no result set.
        SyncLock CriticalObject
            Dim qResults As DataSet = New DataSet

            Dim bFirstTimeThrough As Boolean = True 'The first time through, we want to query the active server.Once it fails, we'll clear it out.
            LastError = String.Empty
            bAllServersDown = False

            Dim q As Integer = 0
            While True
                Do   'Try all servers sequentially when one fails
                    Try
                        If _activeServer = String.Empty Then
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _servers(q), _port)
                        Else
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _activeServer, _port)
                        End If

                        _dbConnection = New SqlConnection(_connectionString)

                        Dim t As New Thread(New ThreadStart(AddressOf ConnectThread))
                        t.Start()

                        t.Join(3000)
                        t = Nothing

                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            Dim da As SqlDataAdapter = New SqlDataAdapter(QueryString, _dbConnection)
                            da.Fill(qResults)

                            _dbConnection.Close()

                            If _activeServer = String.Empty Then
                                _activeServer = _servers(q)
                            End If

                            ' A statement such as an UPDATE fills no table, so success can still
                            ' return Nothing. LastError stays empty in that case, which is how it
                            ' differs from a failure.
                            If qResults.Tables.Count > 0 Then
                                Return qResults.Tables(0)
                            Else
                                Return Nothing
                            End If
                        Else
                            _dbConnection = Nothing

                            If _activeServer = String.Empty Then
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _servers(q))
                            Else
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _activeServer)
                            End If
                        End If
                    Catch ex As Exception
                        LastError = ex.Message

                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            _dbConnection.Close()
                            LastError = "Cannot Open Connection, Shutdown!"
                            ' When the query fails on an open connection, this returns Nothing
                            ' instead of a partly filled table.
                            Return Nothing
                        End If

                        If _activeServer <> String.Empty Then
                            _activeServer = String.Empty

                            If bFirstTimeThrough Then
                                bFirstTimeThrough = False
                                q = 0
                                Continue While
                            End If
                        End If

                    End Try
                    q += 1
                Loop While LastError <> String.Empty AndAlso q < _servers.Count

                Exit While
            End While

            bAllServersDown = True
            LastError = "All servers are down"
            ' Fill has not run on this path, so this check ends in Nothing.
            If qResults Is Nothing OrElse qResults.Tables.Count = 0 Then
                Return Nothing
            End If
            Return qResults.Tables(0)
        End SyncLock
    End Function

    'Runs the specified query against the specified servers failovers will occur automatically
    Public Function GetTable(ByVal cmd As SqlCommand) As DataTable
        ' The caller builds the command with its text and parameters, and this method supplies the
        ' connection. The command runs on at most one server per call, because a failure after the
        ' connection opens returns at once.
        SyncLock CriticalObject
            Dim qResults As DataSet = New DataSet

            Dim bFirstTimeThrough As Boolean = True 'The first time through, we want to query the active server.Once it fails, we'll clear it out.
            LastError = String.Empty
            bAllServersDown = False

            Dim q As Integer = 0
            While True
                Do   'Try all servers sequentially when one fails
                    Try
                        If _activeServer = String.Empty Then
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _servers(q), _port)
                        Else
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _activeServer, _port)
                        End If

                        _dbConnection = New SqlConnection(_connectionString)

                        Dim t As New Thread(New ThreadStart(AddressOf ConnectThread))
                        t.Start()

                        t.Join(3000)
                        t = Nothing

                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            ' Connection is reassigned on every attempt, so the same command
                            ' object can be passed in again later. After the call, it still points
                            ' at the connection that was closed below.
                            cmd.Connection = _dbConnection
                            Dim da As SqlDataAdapter = New SqlDataAdapter(cmd)
                            da.SelectCommand = cmd
                            da.Fill(qResults)

                            _dbConnection.Close()

                            If _activeServer = String.Empty Then
                                _activeServer = _servers(q)
                            End If

                            If qResults.Tables.Count > 0 Then
                                Return qResults.Tables(0)
                            Else
                                Return Nothing
                            End If
                        Else
                            _dbConnection = Nothing

                            If _activeServer = String.Empty Then
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _servers(q))
                            Else
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _activeServer)
                            End If
                        End If
                    Catch ex As Exception
                        LastError = ex.Message

                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            _dbConnection.Close()
                            LastError = "Cannot Open Connection, Shutdown!"
                            Return Nothing
                        End If

                        If _activeServer <> String.Empty Then
                            _activeServer = String.Empty

                            If bFirstTimeThrough Then
                                bFirstTimeThrough = False
                                q = 0
                                Continue While
                            End If
                        End If

                    End Try
                    q += 1
                Loop While LastError <> String.Empty AndAlso q < _servers.Count

                Exit While
            End While

            bAllServersDown = True
            LastError = "All servers are down"
            If qResults Is Nothing OrElse qResults.Tables.Count = 0 Then
                Return Nothing
            End If
            Return qResults.Tables(0)
        End SyncLock
    End Function

    'Runs the specified query against the specified servers failovers will occur automatically
    Public Function RunCommand(ByVal s As String) As Integer
        ' Runs a non-query through the same failover loop and returns the row count from
        ' ExecuteNonQuery. A result of 0 also means failure, so callers tell the two apart by
        ' LastError or AllServersDown.
        SyncLock CriticalObject
            Dim bFirstTimeThrough As Boolean = True
            bAllServersDown = False
            LastError = String.Empty

            Dim q As Integer = 0
            While True
                Do   'Try all servers sequentially when one fails
                    Try
                        If _activeServer = String.Empty Then
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _servers(q), _port)
                        Else
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _activeServer, _port)
                        End If

                        _dbConnection = New SqlConnection(_connectionString)

                        Dim t As New Thread(New ThreadStart(AddressOf ConnectThread))
                        t.Start()

                        t.Join(3000)
                        t = Nothing

                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            Dim cmd As SqlCommand = New SqlCommand(s, _dbConnection)
                            ' ExecuteNonQuery reports -1 for statements that affect no rows by
                            ' count, so -1 can also come back as a successful result.
                            Dim t1 As Integer = cmd.ExecuteNonQuery()
                            _dbConnection.Close()

                            If _activeServer = String.Empty Then
                                _activeServer = _servers(q)
                            End If

                            Return t1
                        Else
                            _dbConnection = Nothing
                            If _activeServer = String.Empty Then
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _servers(q))
                            Else
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _activeServer)
                            End If
                        End If
                    Catch ex As Exception
                        LastError = ex.Message

                        ' Still open here means the server answered and the command itself failed.
                        ' As in RunQuery this returns at once with no failover, so the command is
                        ' not run again on another server, and LastError keeps the server's error.
                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            _dbConnection.Close()
                            Return 0
                        End If

                        If _activeServer <> String.Empty Then
                            _activeServer = String.Empty

                            If bFirstTimeThrough Then
                                bFirstTimeThrough = False
                                q = 0
                                Continue While
                            End If
                        End If

                    End Try
                    q += 1
                Loop While LastError <> String.Empty AndAlso q < _servers.Count

                Exit While
            End While

            bAllServersDown = True
            LastError = "All servers are down"
            Return 0
        End SyncLock
    End Function

    'Runs the specified query against the specified servers failovers will occur automatically
    Public Function RunCommand(ByVal cmd As SqlCommand) As Integer

        ' Command form of RunCommand. The caller's SqlCommand is given the freshly opened
        ' connection, and its own text and parameters are executed unchanged.
        SyncLock CriticalObject
            Dim bFirstTimeThrough As Boolean = True
            bAllServersDown = False
            LastError = String.Empty

            Dim q As Integer = 0
            While True
                Do   'Try all servers sequentially when one fails
                    Try
                        If _activeServer = String.Empty Then
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _servers(q), _port)
                        Else
                            _connectionString = String.Format(My.Settings.SqlConnectionString, _activeServer, _port)
                        End If

                        _dbConnection = New SqlConnection(_connectionString)

                        Dim t As New Thread(New ThreadStart(AddressOf ConnectThread))
                        t.Start()

                        t.Join(3000)
                        t = Nothing

                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            cmd.Connection = _dbConnection
                            Dim t1 As Integer = cmd.ExecuteNonQuery()
                            _dbConnection.Close()

                            If _activeServer = String.Empty Then
                                _activeServer = _servers(q)
                            End If

                            Return t1
                        Else
                            _dbConnection = Nothing
                            If _activeServer = String.Empty Then
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _servers(q))
                            Else
                                Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _activeServer)
                            End If
                        End If
                    Catch ex As Exception
                        LastError = ex.Message

                        ' Unlike RunQuery and the GetTable overloads, this path leaves LastError
                        ' holding the server's own message and returns 0, the same value as a
                        ' command that changed no rows.
                        If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                            _dbConnection.Close()
                            Return 0
                        End If

                        If _activeServer <> String.Empty Then
                            _activeServer = String.Empty

                            If bFirstTimeThrough Then
                                bFirstTimeThrough = False
                                q = 0
                                Continue While
                            End If
                        End If

                    End Try
                    q += 1
                Loop While LastError <> String.Empty AndAlso q < _servers.Count

                Exit While
            End While

            bAllServersDown = True
            LastError = "All servers are down"
            Return 0
        End SyncLock
    End Function

    'Runs the specified query against the specified servers failovers will occur automatically
    Public Function GetColumn(ByVal query As String) As String
        ' Returns the first column of the first row as text, using ExecuteScalar. Unlike the other
        ' methods it does not take CriticalObject, so it can run on another thread while a locked
        ' call is in progress, using the same fields.
        Dim bFirstTimeThrough As Boolean = True
        bAllServersDown = False
        LastError = String.Empty

        Dim q As Integer = 0
        While True
            Do   'Try all servers sequentially when one fails
                Try
                    If _activeServer = String.Empty Then
                        _connectionString = String.Format(My.Settings.SqlConnectionString, _servers(q), _port)
                    Else
                        _connectionString = String.Format(My.Settings.SqlConnectionString, _activeServer, _port)
                    End If

                    _dbConnection = New SqlConnection(_connectionString)

                    Dim t As New Thread(New ThreadStart(AddressOf ConnectThread))
                    t.Start()

                    t.Join(3000)
                    t = Nothing

                    If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                        Dim cmd As SqlCommand = New SqlCommand(query, _dbConnection)
                        Dim retval As Object = cmd.ExecuteScalar()
                        _dbConnection.Close()

                        If _activeServer = String.Empty Then
                            _activeServer = _servers(q)
                        End If

                        ' ExecuteScalar gives Nothing when there are no rows, and a database NULL
                        ' arrives as DBNull, whose ToString is empty. No row, a NULL value and a
                        ' failure therefore all return String.Empty, and only LastError tells them
                        ' apart.
                        If retval IsNot Nothing Then
                            Return retval.ToString()
                        Else
                            Return String.Empty
                        End If
                    Else
                        _dbConnection = Nothing
                        If _activeServer = String.Empty Then
                            Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _servers(q))
                        Else
                            Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _activeServer)
                        End If
                    End If
                Catch ex As Exception
                    LastError = ex.Message

                    If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                        _dbConnection.Close()
                        ' A failure after the connection opened returns at once with no failover,
                        ' as in the other methods. LastError keeps the server's message.
                        Return String.Empty
                    End If

                    If _activeServer <> String.Empty Then
                        _activeServer = String.Empty

                        If bFirstTimeThrough Then
                            bFirstTimeThrough = False
                            q = 0
                            Continue While
                        End If
                    End If

                End Try
                q += 1
            Loop While LastError <> String.Empty AndAlso q < _servers.Count

            Exit While
        End While

        bAllServersDown = True
        LastError = "All servers are down"
        Return String.Empty
    End Function

    'Runs the specified query against the specified servers failovers will occur automatically
    Public Function GetColumn(ByVal cmd As SqlCommand) As String
        ' Command form of GetColumn. The caller's command is given the new connection on each
        ' attempt, and as in the string overload no lock is taken.
        Dim bFirstTimeThrough As Boolean = True
        bAllServersDown = False
        LastError = String.Empty

        Dim q As Integer = 0
        While True
            Do   'Try all servers sequentially when one fails
                Try
                    If _activeServer = String.Empty Then
                        _connectionString = String.Format(My.Settings.SqlConnectionString, _servers(q), _port)
                    Else
                        _connectionString = String.Format(My.Settings.SqlConnectionString, _activeServer, _port)
                    End If

                    _dbConnection = New SqlConnection(_connectionString)

                    Dim t As New Thread(New ThreadStart(AddressOf ConnectThread))
                    t.Start()

                    t.Join(3000)
                    t = Nothing

                    If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                        ' The same command object is handed each new connection, so its parameters
                        ' carry over unchanged if an earlier server failed before the command ran.
                        cmd.Connection = _dbConnection
                        Dim retval As Object = cmd.ExecuteScalar()
                        _dbConnection.Close()

                        If _activeServer = String.Empty Then
                            _activeServer = _servers(q)
                        End If

                        If retval IsNot Nothing Then
                            Return retval.ToString()
                        Else
                            Return String.Empty
                        End If
                    Else
                        _dbConnection = Nothing
                        If _activeServer = String.Empty Then
                            Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _servers(q))
                        Else
                            Throw New Exception("Cannot connect to any server, a subset of the active servers, started with: " & _activeServer)
                        End If
                    End If
                Catch ex As Exception
                    LastError = ex.Message

                    If _dbConnection IsNot Nothing AndAlso _dbConnection.State = ConnectionState.Open Then
                        _dbConnection.Close()
                        Return String.Empty
                    End If

                    If _activeServer <> String.Empty Then
                        _activeServer = String.Empty

                        If bFirstTimeThrough Then
                            bFirstTimeThrough = False
                            q = 0
                            Continue While
                        End If
                    End If

                End Try
                q += 1
            Loop While LastError <> String.Empty AndAlso q < _servers.Count

            Exit While
        End While

        bAllServersDown = True
        LastError = "All servers are down"
        Return String.Empty
    End Function

    ''' <summary>
    ''' Body of the timed open. It opens whatever _dbConnection holds when the thread starts, which
    ''' the calling method has just set. Every exception is swallowed, so the only sign of failure
    ''' the caller sees is that the connection is not Open when its Join returns.
    ''' </summary>
    Public Sub ConnectThread()
        Try
            _dbConnection.Open()
        Catch ex As ThreadAbortException
            Return
        Catch ex As Exception
            Return
        End Try
    End Sub
End Class
