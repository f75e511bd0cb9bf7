' Handles one accepted TCP connection on a background thread. Start launches ProcessThread, which
' gets the client's stream, repeatedly reads whatever text has arrived, passes each non-empty
' chunk together with this instance to basMain.TcpAfterReceive, and loops while the client stays
' connected. Write sends an ASCII reply on the same stream and by default flags the connection for
' closing, which ProcessThread acts on after the current receive returns. Client must be set
' before Start, because the thread calls GetStream on it immediately.
Option Strict On
Option Explicit On
Imports System.Net.Sockets
Class clsTcpData

#Region "Properties"
    Private _tcpClient As TcpClient = Nothing
    Private _stream As NetworkStream = Nothing
    Private _BytesReceived As Integer = 0
    Private _readBuffer(4096) As Byte
    Private _rcvdData As String = String.Empty
    Private _Message As String = String.Empty
    Private tProcess As Threading.Thread
    ''' <summary>
    ''' Set by Write (to its closeConnection argument) or by a failed Read; ProcessThread checks it
    ''' after each pass and calls Close.
    ''' </summary>
    Private bCloseConnection As Boolean = False
    Private bWasInitialized As Boolean = False
    Public Property WasInitialized() As Boolean
        Get
            Return bWasInitialized
        End Get
        Set(ByVal Value As Boolean)
            bWasInitialized = Value
        End Set
    End Property
    Public ReadOnly Property Message() As String
        Get
            Return _Message
        End Get
    End Property
    Public Property Client() As TcpClient
        Get
            Return (_tcpClient)
        End Get
        Set(ByVal Value As TcpClient)
            _tcpClient = Value
        End Set
    End Property
#End Region
    Public Sub New()
        _Message = String.Empty
    End Sub
    ''' <summary>
    ''' Returns immediately; the read loop runs on a background thread, so it does not keep the
    ''' process alive at exit, and any failure to start the thread is swallowed.
    ''' </summary>
    Sub Start()

        Try
            tProcess = New Threading.Thread(AddressOf ProcessThread)
            tProcess.IsBackground = True
            tProcess.Start()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Read blocks until data arrives, so each pass handles one burst of received text. An empty
    ''' result means end of stream or a read error, and the stream is then closed. The loop ends
    ''' once Close has set _tcpClient to Nothing or the client reports it is disconnected; any
    ''' exception ends the thread silently.
    ''' </summary>
    Sub ProcessThread()
        Try
            Dim data As String
            _stream = _tcpClient.GetStream()
            Do
                dbg.Log("Watiting for Read...")
                data = Read()
                If data <> String.Empty Then
                    dbg.Log("After Read. Data contains " & data.Length & " character(s).")
                    basMain.TcpAfterReceive(data, (Me))
                Else
                    dbg.Log("After Read--No Data available.")
                    If _stream IsNot Nothing Then
                        _stream.Close()
                    End If
                End If
                ' When Write left bCloseConnection True (its default) or Read failed, Close runs
                ' here and sets _tcpClient to Nothing, and that stops the loop condition.
                If bCloseConnection Then
                    Close()
                End If
            Loop While Not _tcpClient Is Nothing AndAlso _tcpClient.Connected

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' On Error Resume Next lets each step run even if an earlier one throws, so _tcpClient is
    ''' always cleared. Close(100) gives the stream up to 100 ms to send pending data.
    ''' </summary>
    Sub Close()
        On Error Resume Next
        If _stream IsNot Nothing Then
            _stream.Close(100)
        End If
        If Not _tcpClient Is Nothing AndAlso _tcpClient.Connected Then
            _tcpClient.Close()
        End If
        _tcpClient = Nothing

    End Sub
    ''' <summary>
    ''' The first Read call blocks until at least one byte arrives, or returns 0 at end of stream;
    ''' further reads happen only while DataAvailable reports buffered bytes. The array holds 4097
    ''' bytes because VB declares the upper bound, so a 6000-byte burst that is already buffered is
    ''' read as 4097 and then 1903 bytes, and each chunk is decoded as ASCII on its own.
    ''' </summary>
    Private Function Read() As String
        Try
            Dim bytesRead As Integer
            Dim byteData(4096) As Byte

            Dim builder As New Text.StringBuilder

            If Not _stream Is Nothing AndAlso _stream.CanRead Then
                Do
                    bytesRead = _stream.Read(byteData, 0, byteData.Length)
                    ' Reads NetworkStream into a byte buffer.

                    builder.AppendFormat("{0}", System.Text.Encoding.ASCII.GetString(byteData, 0, bytesRead))
                    dbg.Log("RcvCnt = " & bytesRead & " - ")
                    ' The 1 ms pause gives trailing packets a chance to arrive before
                    ' DataAvailable is checked.
                    System.Threading.Thread.Sleep(1)
                Loop While _stream.DataAvailable
            End If
            Return builder.ToString
        Catch ex As Exception
            dbg.Log("*** Read Error: ", "From Read - " & ex.Message)
            ' Flags the connection for closing; the empty return also makes ProcessThread close
            ' the stream.
            bCloseConnection = True
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' bCloseConnection is updated first, so the closeConnection choice also decides whether
    ''' ProcessThread calls Close after its current pass. Returns True only when the bytes were
    ''' written and flushed; a missing stream or any exception closes the client and returns False.
    ''' </summary>
    Public Function Write(ByVal data As String, Optional ByVal closeConnection As Boolean = True) As Boolean
        Try
            bCloseConnection = closeConnection
            If Not _stream Is Nothing AndAlso _stream.CanWrite Then
                Dim byteData As [Byte]()
                ' CRLF is appended only in stand-alone mode; characters outside ASCII are sent as
                ' '?'.
                If basMain.IsStandAlone = False Then
                    byteData = System.Text.Encoding.ASCII.GetBytes(data)
                Else
                    byteData = System.Text.Encoding.ASCII.GetBytes(data & vbCrLf)
                End If
                _stream.Write(byteData, 0, byteData.Length)
                _stream.Flush()

                dbg.Log("Data sent. SendCnt = " & byteData.Length)
                If closeConnection Then
                    _tcpClient.Close()
                End If
                Return True
            Else
                dbg.Log("***Cannot write to stream Or stream Is Not yet initialized...")
                dbg.Log("Client was reinitialized...")
                If _tcpClient IsNot Nothing AndAlso _tcpClient.Connected Then
                    _tcpClient.Close()
                End If
                Return False
            End If
        Catch ex As IO.IOException
            dbg.Log("*** Error: ", "From Write - " & ex.Message)
            bCloseConnection = True
            If _tcpClient IsNot Nothing AndAlso _tcpClient.Connected Then
                _tcpClient.Close()
            End If
            Return False
        Catch ex As SocketException
            dbg.Log("*** Socket Error: ", "From Write - " & ex.Message)
            bCloseConnection = True
            Dim errorCode As Integer = ex.ErrorCode
            If _tcpClient IsNot Nothing AndAlso _tcpClient.Connected Then
                _tcpClient.Close()
            End If
            Return False
        Catch ex As Exception
            dbg.Log("*** Write Error: ", "From Write - " & ex.Message)
            bCloseConnection = True
            If _tcpClient IsNot Nothing AndAlso _tcpClient.Connected Then
                _tcpClient.Close()
            End If
            Return False
        End Try
    End Function

End Class
