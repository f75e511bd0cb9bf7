' Holds one airport's identity and geographic data, filled by the constructor and then read or
' changed through plain properties. The constructor builds a clsPosition from the latitude and
' longitude and stores the elevation only on that position. The display properties format the
' position and the magnetic variation as text, and Clone gives a shallow copy.
Imports SelnoTix.Legacy.Navigation

Public Class clsAptData
    ''' <summary>
    ''' Set from Lat and Lon in Initialize; the Lat and Lon setters only change their own fields, so
    ''' later changes to them are not reflected here.
    ''' </summary>
    Private pPosition As clsPosition
    Public Property Position() As clsPosition
        Get
            Return pPosition
        End Get
        Set(ByVal value As clsPosition)
            pPosition = value
        End Set
    End Property
    Public Property ID() As String
        Get
            Return pId
        End Get
        Set(ByVal value As String)
            pId = value
        End Set
    End Property
    Public Property Lat() As Single
        Get
            Return pLat
        End Get
        Set(ByVal value As Single)
            pLat = value
        End Set
    End Property
    Public Property Lon() As Single
        Get
            Return pLon
        End Get
        Set(ByVal value As Single)
            pLon = value
        End Set
    End Property
    Public Property Var() As Short
        Get
            Return pVar
        End Get
        Set(ByVal value As Short)
            pVar = value
        End Set
    End Property
    Public Property RwyL() As Short
        Get
            Return pRwyL
        End Get
        Set(ByVal value As Short)
            pRwyL = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal value As String)
            pName = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor has no parameter for this value, so it stays Nothing until assigned.
    ''' </summary>
    Public Property Dame() As String
        Get
            Return pDame
        End Get
        Set(ByVal value As String)
            pDame = value
        End Set
    End Property
    Public Property Iata() As String
        Get
            Return pIata
        End Get
        Set(ByVal value As String)
            pIata = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty string, unlike the other string fields, which start as Nothing; the
    ''' constructor overwrites it with its FIR argument.
    ''' </summary>
    Private pFIR As String = ""
    Public Property Fir() As String
        Get
            Return pFIR
        End Get
        Set(ByVal value As String)
            pFIR = value
        End Set
    End Property
    Public Property IFR() As Boolean
        Get
            Return pIFR
        End Get
        Set(ByVal value As Boolean)
            pIFR = value
        End Set
    End Property
    Public Property AirportOfEntry() As Boolean
        Get
            Return pAirportOfEntry
        End Get
        Set(ByVal value As Boolean)
            pAirportOfEntry = value
        End Set
    End Property
    ''' <summary>
    ''' Reads pPosition directly, so it throws if Position has been set to Nothing afterwards; the
    ''' constructor always sets it.
    ''' </summary>
    Public ReadOnly Property UI_Position() As String
        Get
            Return pPosition.ToString(clsPosition.PositionFormats.positionFormatDEG_MIN)
        End Get
    End Property
    ''' <summary>
    ''' Negative variation is west, zero or positive is east: -3 gives "W 3", 4 gives "E 4", and 0
    ''' gives "E 0".
    ''' </summary>
    Public ReadOnly Property UI_Var() As String
        Get
            If pVar < 0 Then
                Return "W " & Math.Abs(pVar).ToString
            Else
                Return "E " & pVar.ToString
            End If
        End Get
    End Property
    ''' <summary>
    ''' Elev has no field of its own; it is kept only as the Elevation of Position.
    ''' </summary>
    Public Sub New(ByVal Id As String, ByVal Lat As Single, ByVal Lon As Single, ByVal Var As Short, ByVal Name As String, ByVal Elev As Short, ByVal RwyL As Short, ByVal Iata As String, ByVal FIR As String, ByVal IFR As Boolean, ByVal AirportOfEntry As Boolean)
        Initialize(Id, Lat, Lon, Var, Name, Elev, RwyL, Iata, FIR, IFR, AirportOfEntry)
    End Sub
    Private Sub Initialize(ByVal Id As String, ByVal Lat As Single, ByVal Lon As Single, ByVal Var As Short, ByVal Name As String, ByVal Elev As Short, ByVal RwyL As Short, ByVal Iata As String, ByVal FIR As String, ByVal IFR As Boolean, ByVal AirportOfEntry As Boolean)
        Try
            Me.ID = Id
            Me.Lat = Lat
            Me.Lon = Lon
            ' The position must be created here before its Elevation can be set on the next line.
            Me.Position = New clsPosition(Me.Lat, Me.Lon)
            Position.Elevation = Elev
            Me.Var = Var
            Me.Name = Name
            Me.RwyL = RwyL
            Me.Iata = Iata
            Me.Fir = FIR
            Me.IFR = IFR
            Me.AirportOfEntry = AirportOfEntry
        Catch ex As Exception
            ' Any failure is rethrown with a fixed message and the original as inner exception.
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Sub
    ''' <summary>
    ''' MemberwiseClone copies fields only, so the copy and the original share one clsPosition, and
    ''' an elevation change made through one is seen by the other.
    ''' </summary>
    Public Function Clone() As clsAptData
        Return CType(MemberwiseClone(), clsAptData)
    End Function
    Private pId As String
    Private pLat As Single
    Private pLon As Single
    Private pVar As Short
    Private pRwyL As Short
    Private pName As String
    Private pDame As String
    Private pIata As String
    Private pIFR As Boolean
    Private pAirportOfEntry As Boolean
End Class
