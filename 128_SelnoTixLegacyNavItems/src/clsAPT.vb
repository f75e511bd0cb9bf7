' Holds one airport record: identifiers, a position with elevation, the variation, the runway
' length, the FIR and entry/IFR flags. The full constructor hands every value to Initialize, which
' builds a new clsPosition from latitude and longitude and then sets its elevation. Any failure
' there is rethrown with the class name as message. Icao is not stored but derived from FIR each
' time it is read.
Imports LinesAndVectors
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.NavigationDatabase.Interfaces

Public Class clsAPT
    Public Property Name As String = ""
    Public Property Iata As String = ""
    Public Property Position As clsPosition
    Public Property var As Integer
    Public Property RwyL As Integer
    Private pMapid As Long

    Public Property Id As String
    Public Property FIR As String = ""
    Public Property IFR As Boolean
    Public Property AirportOfEntry As Boolean

    ''' <summary>
    ''' Takes the first two characters of FIR, so FIR "ESAA" gives "ES". An empty, null or
    ''' one-character FIR returns String.Empty instead of letting Substring throw.
    ''' </summary>
    Public ReadOnly Property Icao As String
        Get
            If String.IsNullOrEmpty(FIR) Then Return String.Empty
            If FIR.Length < 2 Then Return String.Empty
            Return FIR.Substring(0, 2)
        End Get
    End Property

#Region "Contructors"

    ''' <summary>
    ''' Position stays Nothing here and in the Id-only constructor, so callers must set it before
    ''' anything reads it.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(Id As String)
        Me.Id = Id
    End Sub

    Public Sub New(Position As clsPosition, Id As String)
        Me.Id = Id
        Me.Position = Position
    End Sub

    Public Sub New(Id As String, Lat As Double, Lon As Double, Var As Integer, Name As String, Elev As Short, RwyL As Integer, Iata As String, FIR As String, IFR As Boolean, AirportOfEntry As Boolean)
        Initialize(Id, Lat, Lon, Var, Name, Elev, RwyL, Iata, FIR, IFR, AirportOfEntry)
    End Sub

#End Region

#Region "Functions"

    Private Sub Initialize(Id As String, Lat As Double, Lon As Double, Var As Integer, Name As String, Elev As Short, RwyL As Integer, Iata As String, FIR As String, IFR As Boolean, AirportOfEntry As Boolean)
        Try
            Me.Id = Id
            ' A fresh clsPosition is created, so Elevation has to be assigned after construction
            ' rather than passed in.
            Me.Position = New clsPosition(Lat, Lon)
            Me.Position.Elevation = Elev
            Me.var = Var
            Me.Name = Name
            Me.RwyL = RwyL
            Me.Iata = Iata
            Me.FIR = FIR
            Me.IFR = IFR
            Me.AirportOfEntry = AirportOfEntry
        Catch ex As Exception
            ' The original error is kept as InnerException; only the message is replaced.
            Throw New Exception("NAVItems - clsAPT", ex)
        End Try
    End Sub

#End Region

End Class
