' Describes one point of an airway: its flight level band, course, one-way marker, coordinates,
' closure code, FIR and RAD/CDR data. Every parameterised constructor first runs the parameterless
' one to set defaults. It then calls an Initialize overload; the longer overload assigns the
' shared fields through the shorter one and then adds RADString and CDR. Coordinates and course
' are narrowed to Single, and the closed/weekend flags are folded into a single text code. Clone
' gives a shallow field-by-field copy.
Imports LinesAndVectors
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.NavigationDatabase.Interfaces

Public Class clsAirWaySegment

#Region "Variables and Properties"

    Public Property ID As String
    Public Property Number As Integer
    Public Property PtId As String
    Public Property Comp As String
    Public Property MinFl As Integer
    Public Property MaxFl As Integer
    Public Property Mea As String
    Public Property Curs As Single
    Public Property OneWay As String
    Public Property Icao As String
    Public Property Lat As Single
    Public Property Lon As Single
    Public Property Var As Short
    Public Property Direction As String
    Public Property Position As clsPosition
    Public Property Closed As String
    Public Property FIR As String
    Public Property RADString As String
    Public Property CDR As Boolean
    Public Property CDRClosed As Integer
    Public Property CruiseTable As String
    Public Property NAVId As Integer
    Public Property RecordId As Integer
    Public Property DrawSegment As Boolean     'used by some projects that filter segments for where to draw them
    Public Property Airways As String
    Public Property IdFir As String
    ''' <summary>
    ''' Reads the backing field directly. With the parameterless constructor Position is Nothing, so
    ''' this throws until Position is set.
    ''' </summary>
    Public ReadOnly Property Ui_Position As String
        Get
            Return _Position.ToString(clsPosition.PositionFormats.DegMin)
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' These defaults survive the other constructors, since neither Initialize overload touches
    ''' CDRClosed or DrawSegment.
    ''' </summary>
    Public Sub New()
        CDRClosed = -9
        DrawSegment = True
    End Sub

    ''' <summary>A segment that is neither closed nor a weekend route (the navigation data manager converts NAV2 segments this way).</summary>
    Public Sub New(Id As String, PtId As String, Comp As String, MinFl As Integer, MaxFl As Integer, Mea As String, Curs As Double, OneWay As String, Icao As String, Lat As Double, Lon As Double, Direction As String, FIR As String)
        Me.New(Id, PtId, Comp, MinFl, MaxFl, Mea, Curs, OneWay, Icao, Lat, Lon, Direction, FIR, False, False)
    End Sub

    Public Sub New(Id As String, PtId As String, Comp As String, MinFl As Integer, MaxFl As Integer, Mea As String, Curs As Double, OneWay As String, Icao As String, Lat As Double, Lon As Double, Direction As String, FIR As String, Closed As Boolean, Weekend As Boolean)
        Me.New
        Initialize(Id, PtId, Comp, MinFl, MaxFl, Mea, Curs, OneWay, Icao, Lat, Lon, Direction, FIR, Closed, Weekend)
    End Sub

    Public Sub New(Id As String, PtId As String, Comp As String, MinFl As Integer, MaxFl As Integer, Mea As String, Curs As Double, OneWay As String, Icao As String, Lat As Double, Lon As Double, Direction As String, FIR As String, Closed As Boolean, Weekend As Boolean, RADString As String, CDR As Boolean)
        Me.New
        ' CShort runs outside any Try, so a MinFl or MaxFl outside -32768..32767 raises a plain
        ' OverflowException here rather than the wrapped one.
        Initialize(Id, PtId, Comp, CShort(MinFl), CShort(MaxFl), Mea, Curs, OneWay, Icao, Lat, Lon, Direction, FIR, Closed, Weekend, RADString, CDR)
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Converts the flight levels back to Integer for the shorter overload. An error raised inside
    ''' that overload ends up wrapped twice.
    ''' </summary>
    Private Sub Initialize(Id As String, PtId As String, Comp As String, MinFl As Short, MaxFl As Short, Mea As String, Curs As Double, OneWay As String, Icao As String, Lat As Double, Lon As Double, Direction As String, FIR As String, Closed As Boolean, Weekend As Boolean, RADString As String, CDR As Boolean)
        Try
            Initialize(Id, PtId, Comp, CInt(MinFl), CInt(MaxFl), Mea, Curs, OneWay, Icao, Lat, Lon, Direction, FIR, Closed, Weekend)
            Me.RADString = RADString
            Me.CDR = CDR
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWaySegment", ex)
        End Try
    End Sub

    Private Sub Initialize(Id As String, PtId As String, Comp As String, MinFl As Integer, MaxFl As Integer, Mea As String, Curs As Double, OneWay As String, Icao As String, Lat As Double, Lon As Double, Direction As String, FIR As String, Closed As Boolean, Weekend As Boolean)
        Try
            Me.ID = Id
            Me.PtId = PtId
            Me.Comp = Comp
            Me.MinFl = MinFl
            Me.MaxFl = MaxFl
            Me.Mea = Mea
            Me.Curs = CSng(Curs)
            Me.OneWay = OneWay
            Me.Icao = Icao
            ' Lat and Lon are stored as Single, and Position is built from those narrowed values,
            ' so Position matches the Lat/Lon that clsAirWay.AddSegment compares.
            Me.Lat = CSng(Lat)
            Me.Lon = CSng(Lon)
            Me.Position = New clsPosition(Me.Lat, Me.Lon)
            Me.Direction = Direction
            Me.FIR = FIR
            ' Id "A1" with FIR "ESAA" gives "A1, ESAA".
            Me.IdFir = Id & ", " & FIR
            ' Closed takes priority over Weekend: both true gives "C", Weekend only gives "W",
            ' neither gives "".
            Me.Closed = CStr(IIf(Closed, "C", ""))
            If Me.Closed = "" Then Me.Closed = CStr(IIf(Weekend, "W", ""))
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWaySegment", ex)
        End Try
    End Sub

    ''' <summary>
    ''' BitConverter uses the machine's byte order, so these round-trip only on the same
    ''' architecture.
    ''' </summary>
    Private Function IntToByteArray(Int As Integer) As Byte()
        Try
            Return BitConverter.GetBytes(Int)
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWaySegment", ex)
        End Try
    End Function

    Private Function ByteArrayToInteger(Arr() As Byte) As Integer
        Try
            ' Reads the first four bytes; a shorter or null array throws, and the error is
            ' rethrown wrapped.
            Return BitConverter.ToInt32(Arr, 0)
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWaySegment", ex)
        End Try
    End Function

    Private Function IntToByteArray(Sht As Short) As Byte()
        Try
            Return BitConverter.GetBytes(Sht)
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWaySegment", ex)
        End Try
    End Function

    Private Function ByteArrayToshort(Arr() As Byte) As Short
        Try
            ' Reads the first two bytes, with the same wrapping on a short or null array.
            Return BitConverter.ToInt16(Arr, 0)
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWaySegment", ex)
        End Try
    End Function

    ''' <summary>
    ''' ID "A1", PtId "PT", MinFl 100, MaxFl 245, Closed "W" and OneWay "+" give "A1-PT (100-245, W,
    ''' +)". A "C" closure adds nothing, and a null or empty OneWay is left out.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim Weekend As String = ""
        Dim Flight As String = ""
        Dim OneWayText As String = ""
        Try
            Flight = MinFl.ToString + "-" + MaxFl.ToString
            If Closed = "W" Then Weekend = ", W"
            If Not OneWay Is Nothing Then If OneWay <> "" Then OneWayText = ", " + OneWay
            Return ID + "-" + PtId + " (" + Flight + Weekend + OneWayText + ")"
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWaySegment", ex)
        End Try
    End Function

    Public Function Clone() As clsAirWaySegment
        ' Fields are copied one by one; objects they refer to are not copied, so they are shared
        ' with the original.
        Return DirectCast(Me.MemberwiseClone(), clsAirWaySegment)
    End Function

#End Region

End Class
