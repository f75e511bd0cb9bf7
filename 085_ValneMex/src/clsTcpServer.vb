' Listens for TCP connections on all local addresses at ServerPort (2477 unless changed) and hands
' each accepted client to its own clsTcpData, whose background thread does the reading and
' replying. Start opens the listener and posts one asynchronous accept; ListenerCallback completes
' it, starts the connection handler and posts the next accept, so one accept is pending at a time
' while earlier clients run in parallel. The remaining methods read, write and close through the
' class's own _TCPClient and _dataStream fields, raising BeforeReceive and AfterReceive and
' publishing text through Message. bIsListening tracks whether an accept is pending, and Close
' uses it to resume accepting.
Option Strict On
Option Explicit On
Imports System.Net
Imports System.Net.Sockets
Imports System.ComponentModel
Class clsTcpServer

#Region " Private Variables "
    Private _Protocol As ProtocolType = ProtocolType.Tcp
    Private _ThreadReceive As System.Threading.Thread
    Private _ClientPort As Integer = 2477
    Private _Message As String = ""
    Private _rcvdData As String = ""
    Private _Encode As EncodingType = EncodingType.Default
    Private _TCPClient As TcpClient
    Private _TCPListener As TcpListener
    Private _Client As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)
    Private _BytesReceived As Integer = 0
    Private _closing As Boolean = False
    Private _dataStream As NetworkStream
    ' Buffer for reading data
    Private _readBuffer(4096) As Byte
    Private bCloseConnection As Boolean = False
    Private _bWasInitialized As Boolean = False
#End Region

#Region " Events "
    <Description("This event is fired right before an inbound message is received.")> _
    Event BeforeReceive As EventHandler
    <Description("This event is fired immediatley after an inbound message is received.")> _
    Event AfterReceive As EventHandler
#End Region

#Region " Properties "
    Private bIsListening As Boolean = False
    ReadOnly Property IsListening() As Boolean
        Get
            Return bIsListening
        End Get
    End Property
    <Description("The encoding to use with received messages.")> _
    Property Encode() As EncodingType
        Get
            Return _Encode
        End Get
        Set(ByVal Value As EncodingType)
            _Encode = Value
        End Set
    End Property
    <Description("The number of bytes received by the server in the most recent message.")> _
    ReadOnly Property BytesReceived() As Integer
        Get
            Return _BytesReceived
        End Get
    End Property
    <Description("Read Only. The message received by the server.")> _
    ReadOnly Property Message() As String
        Get
            Return _Message
        End Get
    End Property
    <Description("The client IPEndPoint.")> _
    Property Client() As System.Net.IPEndPoint
        Get
            Return _Client
        End Get
        Set(ByVal Value As System.Net.IPEndPoint)
            _Client = Value
        End Set
    End Property
    <Description("The server port to check for inbound data.")> _
    Property ServerPort() As Integer
        Get
            Return _ClientPort
        End Get
        Set(ByVal Value As Integer)
            _ClientPort = Value
        End Set
    End Property
    <Description("The server protocol to use. Only TCP is supported here.")> _
    Property Protocol() As ProtocolType
        Get
            Return _Protocol
        End Get
        Set(ByVal Value As ProtocolType)
            _Protocol = Value
        End Set
    End Property
    Public Property WasInitialized() As Boolean
        Get
            Return _bWasInitialized
        End Get
        Set(ByVal Value As Boolean)
            _bWasInitialized = Value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Any failure, such as the port already being in use, is swallowed and only leaves IsListening
    ''' False.
    ''' </summary>
    Sub Start()
        Try
            _TCPListener = New TcpListener(IPAddress.Any, _ClientPort)
            _TCPListener.Start()
            dbg.Log("Listening now...")
            _TCPListener.BeginAcceptTcpClient(New AsyncCallback(AddressOf ListenerCallback), Nothing)
            bIsListening = True
        Catch ex As Exception
            bIsListening = False
        End Try
    End Sub
    ''' <summary>
    ''' Stopping the listener also ends its pending accept, whose callback then fails and leaves
    ''' bIsListening False.
    ''' </summary>
    Sub [Stop]()
        Try
            If Not _TCPListener Is Nothing Then
                _TCPListener.Stop()
            End If
            bIsListening = False
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Closes the current stream and client, then, if no accept is pending, waits one second and
    ''' posts a new accept on the existing listener. Exceptions are swallowed, so a failed re-arm
    ''' leaves IsListening False.
    ''' </summary>
    Sub Close()
        Try
            If _dataStream IsNot Nothing Then
                _dataStream.Close(100)
            End If
            If Not _TCPClient Is Nothing AndAlso _TCPClient.Connected Then
                _TCPClient.Close()
            End If
            _TCPClient = Nothing
            If bIsListening = False Then
                Threading.Thread.Sleep(1000)
                dbg.Log("Listening now...")
                _TCPListener.BeginAcceptTcpClient(New AsyncCallback(AddressOf ListenerCallback), Nothing)
                bIsListening = True
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread when a client connects. EndAcceptTcpClient completes this
    ''' accept, and a new accept is posted before returning, so further clients can connect while
    ''' this one is served. If anything throws, no new accept is posted and bIsListening is set
    ''' False, which is what lets Close re-arm later.
    ''' </summary>
    Private Sub ListenerCallback(ByVal ar As IAsyncResult)
        Dim tData As clsTcpData
        Try
            tData = New clsTcpData

            tData.Client = _TCPListener.EndAcceptTcpClient(ar)
            dbg.Log("Connection with Client has been established...", "Ready to receive data...")
            ' Clears the server-level message state for the new connection.
            _Message = ""
            _rcvdData = ""
            tData.Start()
            dbg.Log("Waiting for another client...")
            _TCPListener.BeginAcceptTcpClient(New AsyncCallback(AddressOf ListenerCallback), Nothing)
            bIsListening = True
        Catch ex As Exception
            bIsListening = False
            dbg.Log("*** ListenerCallback Error: ", "From ListenerCallback - " & ex.Message)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Completes one asynchronous read and posts the next, so text accumulates in _rcvdData across
    ''' callbacks. A read shorter than 4096 bytes is taken as the end of a message: for a 5000-byte
    ''' message, the first callback gets 4096 bytes and only appends them, and the second gets 904
    ''' and publishes all 5000 characters through Message and AfterReceive. A message whose length
    ''' is an exact multiple of 4096 is published only after a later, shorter read.
    ''' </summary>
    Private Sub OnReadAsyncEnd(ByVal ar As IAsyncResult)
        Try

            _BytesReceived = _dataStream.EndRead(ar)

            ' Zero bytes means the peer closed its side; with nothing received yet, the stream is
            ' closed and the server goes back to accepting instead of reading. If Message still
            ' holds text, execution falls through instead and, since 0 is below 4096, publishes
            ' whatever is pending in _rcvdData.
            If _BytesReceived = 0 AndAlso _Message.Length = 0 Then
                If _dataStream IsNot Nothing Then
                    _dataStream.Close()
                End If
                dbg.Log("No data available. Closing connection...")
                dbg.Log("Listening now...")
                _TCPListener.BeginAcceptTcpClient(New AsyncCallback(AddressOf ListenerCallback), Nothing)
                Exit Sub
            End If
            _rcvdData &= System.Text.Encoding.ASCII.GetString(_readBuffer, 0, _BytesReceived)
            If _BytesReceived < 4096 Then
                _Message = _rcvdData
                _rcvdData = ""

                RaiseEvent AfterReceive(Me, New EventArgs)
                dbg.Log("Message was received and accepted. Raised AfterReceive event to parent application")
            End If
            ' Each read gets a fresh 4097-byte array, of which BeginRead fills at most 4096 bytes.
            _readBuffer = New [Byte](4096) {}
            ' start reading again
            _dataStream.BeginRead(_readBuffer, 0, 4096, AddressOf OnReadAsyncEnd, Nothing)
        Catch ex As Exception
            ' Any failure, including EndRead on a closed stream, closes the stream and posts a new
            ' accept so that the server keeps accepting clients.
            dbg.Log("*** OnReadAsyncEnd Error: " & ex.Message)
            If _dataStream IsNot Nothing Then
                _dataStream.Close()
            End If
            dbg.Log("No data available. Closing connection...")

            dbg.Log("Listening now...")
            _TCPListener.BeginAcceptTcpClient(New AsyncCallback(AddressOf ListenerCallback), Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Polls every 100 ms, because Read returns at once with an empty string when nothing is
    ''' buffered. BeforeReceive is raised on every pass, whether or not data came; AfterReceive is
    ''' raised only when text arrived. The loop stops when _TCPClient is Nothing or disconnected,
    ''' which includes a read error, since Read then calls Close.
    ''' </summary>
    Public Sub WaitForRead()
        Try
            Dim data As String
            Do
                data = Read()
                RaiseEvent BeforeReceive(Me, New EventArgs)
                If data <> String.Empty Then
                    _Message = data.ToString
                    RaiseEvent AfterReceive(Me, New EventArgs)
                Else

                    Dim s As NetworkStream = _dataStream
                End If
                Threading.Thread.Sleep(100)
            Loop While Not _TCPClient Is Nothing AndAlso _TCPClient.Connected

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Unlike clsTcpData.Read, DataAvailable is checked before the first read, so this never blocks
    ''' and returns an empty string when nothing has arrived or the stream is missing or unreadable.
    ''' A read error closes the connection through Close, which also re-arms accepting when no
    ''' accept is pending.
    ''' </summary>
    Private Function Read() As String
        Try
            Dim bytesRead As Integer
            Dim byteData(4096) As Byte

            Dim builder As New Text.StringBuilder
            If Not _dataStream Is Nothing Then
                If _dataStream.CanRead Then
                    Do While _dataStream.DataAvailable = True
                        bytesRead = _dataStream.Read(byteData, 0, byteData.Length)
                        ' Reads NetworkStream into a byte buffer.
                        builder.AppendFormat("{0}", System.Text.Encoding.ASCII.GetString(byteData, 0, bytesRead))
                    Loop
                Else
                    dbg.Log("Cannot read from stream.")
                End If
            Else
                dbg.Log("Stream was not initialized.")
            End If


            Return builder.ToString
        Catch ex As Exception
            dbg.Log("*** Read Error: ", "From Read - " & ex.Message)
            bCloseConnection = True
            Call Close()
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Always appends CRLF and sends ASCII. startListening clears Message after the send, and
    ''' closeConnection runs Close after a successful send. With no writable stream it returns False
    ''' without closing; any exception closes the connection and returns False.
    ''' </summary>
    Public Function Write(ByVal data As String, Optional ByVal startListening As Boolean = False, Optional ByVal closeConnection As Boolean = False) As Boolean
        Try
            If Not _dataStream Is Nothing AndAlso _dataStream.CanWrite Then
                Dim byteData As [Byte]() = System.Text.Encoding.ASCII.GetBytes(data & vbCrLf)
                _dataStream.Write(byteData, 0, byteData.Length)
                _dataStream.Flush()
                If startListening Then
                    _Message = String.Empty
                End If
                If closeConnection Then
                    Call Close()
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As IO.IOException
            dbg.Log("*** Error: ", "From Write - " & ex.Message)
            bCloseConnection = True
            Call Close()
            Return False
        Catch ex As SocketException
            dbg.Log("*** Socket Error: ", "From Write - " & ex.Message)
            Dim errorCode As Integer = ex.ErrorCode
            bCloseConnection = True
            Call Close()
            Return False
        Catch ex As Exception
            dbg.Log("*** Write Error: ", "From Write - " & ex.Message)
            bCloseConnection = True
            Call Close()
            Return False
        End Try
    End Function
#End Region


End Class
