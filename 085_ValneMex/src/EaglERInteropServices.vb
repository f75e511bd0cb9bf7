' Wraps one AdErCalc instance held in fpc and passes its request, aircraft, result and message
' values through properties that read or write it directly. The collection properties copy items
' between ArrayLists and the calculator's own collections. A private routine reads a byte-inverted
' file under the common application data folder, finds the line carrying the sciman1 marker and
' fills the database server list from it. Nested enumerations define the form, calculation,
' alternate and error codes used alongside the calculator.
Option Explicit On
Option Strict Off
Imports AdEaglERInterop

Imports System.IO

Friend Class EaglERInteropServices

#Region "Declarations"

    ''' <summary>
    ''' Most properties read or write this calculator with no Nothing check, so it has to be
    ''' assigned before they are used.
    ''' </summary>
    Private fpc As AdErCalc
    ''' <summary>
    ''' LoadRIF only appends to this list and never clears it, so a second successful load adds the
    ''' same servers again.
    ''' </summary>
    Private _dbServers As List(Of String)
    Private mInitialized As Boolean
#End Region

#Region "Helper Functions"
    Public ReadOnly Property DbServers As List(Of String)
        Get
            Return _dbServers
        End Get
    End Property

    Public ReadOnly Property Initialized As Boolean
        Get
            Return mInitialized
        End Get
    End Property

    Public Property SwitchMessages() As ArrayList
        Get
            ' Any exception while copying, including one from a missing calculator, yields an
            ' empty list rather than an error.
            Try
                Dim Messages As New ArrayList()
                ' The calculator's collection is read from index 1 to Count, so it is treated as
                ' 1-based.
                For i As Integer = 1 To fpc.SwitchMessages.Count
                    Messages.Add(fpc.SwitchMessages.Item(i))
                Next
                Return Messages
            Catch ex As Exception
                Return New ArrayList()
            End Try
        End Get
        Set(value As ArrayList)
            ' Clearing first makes the assigned list replace the calculator's messages instead of
            ' adding to them; each item must convert to String or the loop throws partway through.
            fpc.SwitchMessages.Clear()
            For Each line As String In value
                fpc.SwitchMessages.Add(line)
            Next
        End Set
    End Property

    Public WriteOnly Property MELCDLs() As ArrayList
        Set(value As ArrayList)
            ' Same replace-then-copy rule as the SwitchMessages setter, but for a collection that
            ' can only be written from here.
            fpc.MELCDLs.Clear()
            For Each line As String In value
                fpc.MELCDLs.Add(line)
            Next
        End Set
    End Property

    Public Property AtcCode() As String
        Get
            Return fpc.atcCode
        End Get
        Set(ByVal value As String)
            fpc.atcCode = value
        End Set
    End Property

    Public WriteOnly Property DepressMandatory() As Boolean
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Public WriteOnly Property MaxAltDistEngineInop() As Integer
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public WriteOnly Property MaxAltDistDepress() As Integer
        Set(ByVal Value As Integer)

        End Set
    End Property


    Public Property AircraftID As String
        Get
            ' CStr turns the calculator's value into a String; the setters hand the String
            ' straight back.
            Return CStr(fpc.AircraftID)
        End Get
        Set(value As String)
            fpc.AircraftID = value
        End Set
    End Property

    Public Property AircraftType As String
        Get
            Return CStr(fpc.AircraftType)
        End Get
        Set(value As String)
            fpc.AircraftType = value
        End Set
    End Property

    Public Property EngineType As String
        Get
            Return CStr(fpc.EngineType)
        End Get
        Set(value As String)
            fpc.EngineType = value
        End Set
    End Property

    Public Property ApCodeOrigin As String
        Get
            Return CStr(fpc.ApCodeOrigin)
        End Get
        Set(value As String)
            fpc.ApCodeOrigin = value
        End Set
    End Property

    Public ReadOnly Property Method1_METW As Single
        Get
            ' The calculator's value is narrowed to Single with CSng.
            Return CSng(fpc.M1METW)
        End Get
    End Property

    Public ReadOnly Property Method2_METW As Single
        Get
            Return CSng(fpc.M2METW)
        End Get
    End Property

    Public Property System As String
        Get
            Return fpc.System
        End Get
        Set(value As String)
            fpc.System = value
        End Set
    End Property

    Public ReadOnly Property SolutionID As String
        Get
            Return CStr(fpc.solutionID)
        End Get
    End Property

    Public Property Username As String
        Get
            Return fpc.Username
        End Get
        Set(value As String)
            fpc.Username = value
        End Set
    End Property

    Public Property XmlRequest As String
        Get
            Return fpc.XmlRequest
        End Get
        Set(value As String)
            fpc.XmlRequest = value
        End Set
    End Property

    Public ReadOnly Property XmlResults As String
        Get
            Return fpc.xmlResults
        End Get
    End Property

    Public Property ErrorMessage As String
        Get
            ' A non-Nothing message comes back trimmed, and Nothing becomes an empty string, so
            ' callers can test the length without checking for Nothing.
            If (Not fpc.ErrorMessage Is Nothing) Then
                Return CType(fpc.ErrorMessage, Object).ToString().Trim()
            End If
            Return String.Empty
        End Get
        Set(value As String)
            fpc.ErrorMessage = value
        End Set
    End Property

    Public ReadOnly Property OptionCodes As clsOptionCodes
        Get
            Return fpc.OptionCodes
        End Get
    End Property

    Public ReadOnly Property UnsuitableApts As clsUnsuitableApts
        Get
            Return fpc.UnsuitableApts
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when a line containing the marker is found and its servers are added; an
    ''' empty file, a missing marker or any exception returns False after logging.
    ''' </summary>
    Private Function LoadRIF() As Boolean
        Try
            Dim result As String = String.Empty
            Dim llines As Byte() = My.Computer.FileSystem.ReadAllBytes(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PELVAREX\bin\pelvarex.sys"))
            If llines IsNot Nothing AndAlso llines.Length > 0 Then
                Dim buf As String = String.Empty
                For i As Integer = 0 To llines.Length - 1
                    ' Each byte is inverted as 255 minus its value before it is turned into a
                    ' character, so the whole file is rebuilt as one string.
                    buf += Chr(255 - CByte(llines(CLng(i))))
                Next

                dbg.Log("RIF file: " + buf)
                ' Only runs of exactly three NUL characters are removed, so shorter runs stay in
                ' the text.
                buf = buf.Replace(Chr(0).ToString() + Chr(0).ToString() + Chr(0).ToString(), "")
                ' Lines are split on carriage return alone, so any line feed stays at the start of
                ' the following piece.
                Dim linesByte As String() = buf.Split(New Char() {ControlChars.Cr})
                If linesByte.Length > 0 Then
                    For Each line As String In linesByte
                        Dim postIndex As Integer = line.IndexOf("sciman1")
                        If postIndex <> -1 Then
                            ' Everything after the first @ is taken; for example, "x@a?p;b?q"
                            ' gives the items "a?p" and "b?q", which become the servers "a" and
                            ' "b".
                            Dim subStr As String = line.Substring(line.IndexOf("@") + 1)
                            Dim servers As String() = subStr.Split(New Char() {";"c})
                            For Each server As String In servers
                                server = server.Substring(0, server.IndexOf("?"))
                                _dbServers.Add(server)
                            Next
                            dbg.Log("Number of servers found: " + CStr(_dbServers.Count) + "")
                            ' Only the first line holding the marker is used, and any lines after
                            ' it are ignored.
                            Return True
                        End If
                    Next
                End If
            End If
            dbg.Log("*** RIF file is NOT correctly saved! ***")
            Return False
        Catch ex As Exception
            dbg.Log("Error reading RIF file: ")
            dbg.Log(ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Enumerations"

    Public Enum FormModes
        ''' <summary>
        ''' NonInteract and Interact follow Show, so they take the values 0 and 1.
        ''' </summary>
        Show = -1
        NonInteract
        Interact
    End Enum

    Public Enum BooleanTypes
        No
        Yes
    End Enum

    Public Enum Availability
        ''' <summary>
        ''' Failure is -1, so Available is 0 and NotAvailable is 1.
        ''' </summary>
        Failure = -1
        Available
        NotAvailable
    End Enum

    Public Enum CalcTypes
        EngineInop
        Depressurization
        Combined
        Split
    End Enum

    Public Enum AlternateTypes
        None
        Takeoff
        Destination
        FiveHundredMile
        Metres
        NauticalMilesPerHour
    End Enum

    Public Enum CalcMethods
        One = 1
        Two = 2
        ''' <summary>
        ''' Both equals One Or Two, so the values can be combined or tested as bits.
        ''' </summary>
        Both = 3
    End Enum

    Public Enum ErrCodes
        ''' <summary>
        ''' The two missing-parameter codes are negative, which keeps them apart from None and the
        ''' positive failure codes.
        ''' </summary>
        MissingLdParms = -2
        MissingToParms = -1
        None = 0
        Cancel = 1
        BadParm = 2
        CalcFailure = 3
        EngFailure = 4
        System = 5
        Init = 6
    End Enum

#End Region

End Class
