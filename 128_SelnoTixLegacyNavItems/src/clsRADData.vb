''' <summary>
''' Holds one restriction record for an airway segment. It has a number, annex, airway, from and to
''' points, closed and weekend flags, a flight-level band, airport/FIR inclusion and exclusion
''' lists, a route text and optional positions for both ends. Each constructor forwards to a private
''' Initialize overload. The overloads that take positions or integer coordinates first call the
''' base overload for the scalar fields, then set FromPos and ToPos. CheckIcao tests an airport and
''' FIR against a slash-delimited include list and its exclusion list.
''' </summary>
Public Class clsRADData
    Private pNummer As Integer
    Private pAnnex As String
    Private pAirway As String
    Private pFrom_pkt As String
    Private pTo_pkt As String
    ''' <summary>
    ''' Closed and Weekend are exposed as Boolean properties but stored in String fields, so every
    ''' get and set converts between the two types.
    ''' </summary>
    Private pClosed As String
    Private pWeekend As String
    Private pFrom_FL As String
    Private pTo_FL As String
    Private pOnly_from_Apt_FIR As String
    Private pExcept_Apt_FIR__only_from_ As String
    Private pOnly_to_Apt_FIR As String
    Private pExcept_Apt_FIR__only_to_ As String
    Private pNot_from_Apt_FIR As String
    Private pExcept_Apt_FIR__not_from_ As String
    Private pNot_to_Apt_FIR As String
    Private pExcept_Apt_FIR__not_to_ As String
    Private pSRS_route As String

    ''' <summary>
    ''' Positions of the segment's two ends. They stay Nothing when the 18-argument constructor is
    ''' used.
    ''' </summary>
    Private pFromPos As Navigation.clsPosition
    Private pToPos As Navigation.clsPosition

    Public Property Nummer() As Integer
        Get
            Return pNummer
        End Get
        Set(ByVal Value As Integer)
            pNummer = Value
        End Set
    End Property

    Public Property Annex() As String
        Get
            Return pAnnex
        End Get
        Set(ByVal Value As String)
            pAnnex = Value
        End Set
    End Property

    Public Property Airway() As String
        Get
            Return pAirway
        End Get
        Set(ByVal Value As String)
            pAirway = Value
        End Set
    End Property

    Public Property From_pkt() As String
        Get
            Return pFrom_pkt
        End Get
        Set(ByVal Value As String)
            pFrom_pkt = Value
        End Set
    End Property

    Public Property To_pkt() As String
        Get
            Return pTo_pkt
        End Get
        Set(ByVal Value As String)
            pTo_pkt = Value
        End Set
    End Property

    Public Property Closed() As Boolean
        Get
            Return pClosed
        End Get
        Set(ByVal Value As Boolean)
            pClosed = Value
        End Set
    End Property

    Public Property Weekend() As Boolean
        Get
            Return pWeekend
        End Get
        Set(ByVal Value As Boolean)
            pWeekend = Value
        End Set
    End Property

    Public Property From_FL() As String
        Get
            Return pFrom_FL
        End Get
        Set(ByVal Value As String)
            pFrom_FL = Value
        End Set
    End Property

    Public Property To_FL() As String
        Get
            Return pTo_FL
        End Get
        Set(ByVal Value As String)
            pTo_FL = Value
        End Set
    End Property

    Public Property Only_from_Apt_FIR() As String
        Get
            Return pOnly_from_Apt_FIR
        End Get
        Set(ByVal Value As String)
            pOnly_from_Apt_FIR = Value
        End Set
    End Property

    Public Property Except_Apt_FIR__only_from_() As String
        Get
            Return pExcept_Apt_FIR__only_from_
        End Get
        Set(ByVal Value As String)
            pExcept_Apt_FIR__only_from_ = Value
        End Set
    End Property

    Public Property Only_to_Apt_FIR() As String
        Get
            Return pOnly_to_Apt_FIR
        End Get
        Set(ByVal Value As String)
            pOnly_to_Apt_FIR = Value
        End Set
    End Property

    Public Property Except_Apt_FIR__only_to_() As String
        Get
            Return pExcept_Apt_FIR__only_to_
        End Get
        Set(ByVal Value As String)
            pExcept_Apt_FIR__only_to_ = Value
        End Set
    End Property

    Public Property Not_from_Apt_FIR() As String
        Get
            Return pNot_from_Apt_FIR
        End Get
        Set(ByVal Value As String)
            pNot_from_Apt_FIR = Value
        End Set
    End Property

    Public Property Except_Apt_FIR__not_from_() As String
        Get
            Return pExcept_Apt_FIR__not_from_
        End Get
        Set(ByVal Value As String)
            pExcept_Apt_FIR__not_from_ = Value
        End Set
    End Property

    Public Property Not_to_Apt_FIR() As String
        Get
            Return pNot_to_Apt_FIR
        End Get
        Set(ByVal Value As String)
            pNot_to_Apt_FIR = Value
        End Set
    End Property

    Public Property Except_Apt_FIR__not_to_() As String
        Get
            Return pExcept_Apt_FIR__not_to_
        End Get
        Set(ByVal Value As String)
            pExcept_Apt_FIR__not_to_ = Value
        End Set
    End Property

    Public Property SRS_route() As String
        Get
            Return pSRS_route
        End Get
        Set(ByVal Value As String)
            pSRS_route = Value
        End Set
    End Property

    Public Property FromPos() As Navigation.clsPosition
        Get
            Return pFromPos
        End Get
        Set(ByVal Value As Navigation.clsPosition)
            pFromPos = Value
        End Set
    End Property

    Public Property ToPos() As Navigation.clsPosition
        Get
            Return pToPos
        End Get
        Set(ByVal Value As Navigation.clsPosition)
            pToPos = Value
        End Set
    End Property

    ''' <summary>
    ''' No constructor sets this field, so it starts as False and changes only through the property.
    ''' </summary>
    Private pProcessed As Boolean

    Public Property Processed() As Boolean
        Get
            Return pProcessed
        End Get
        Set(ByVal Value As Boolean)
            pProcessed = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets only the descriptive fields, so FromPos and ToPos stay Nothing.
    ''' </summary>
    Public Sub New(ByVal Nummer As Integer, ByVal Annex As String, ByVal Airway As String, ByVal From_pkt As String, ByVal To_pkt As String, ByVal Closed As Boolean, ByVal Weekend As Boolean, ByVal From_FL As String, ByVal To_FL As String, ByVal Only_from_Apt_FIR As String, ByVal Except_Apt_FIR__only_from_ As String, ByVal Only_to_Apt_FIR As String, ByVal Except_Apt_FIR__only_to_ As String, ByVal Not_from_Apt_FIR As String, ByVal Except_Apt_FIR__not_from_ As String, ByVal Not_to_Apt_FIR As String, ByVal Except_Apt_FIR__not_to_ As String, ByVal SRS_route As String)
        Initialize(Nummer, Annex, Airway, From_pkt, To_pkt, Closed, Weekend, From_FL, To_FL, Only_from_Apt_FIR, Except_Apt_FIR__only_from_, Only_to_Apt_FIR, Except_Apt_FIR__only_to_, Not_from_Apt_FIR, Except_Apt_FIR__not_from_, Not_to_Apt_FIR, Except_Apt_FIR__not_to_, SRS_route)
    End Sub

    ''' <summary>
    ''' Stores the supplied position objects as given.
    ''' </summary>
    Public Sub New(ByVal Nummer As Integer, ByVal Annex As String, ByVal Airway As String, ByVal From_pkt As String, ByVal To_pkt As String, ByVal Closed As Boolean, ByVal Weekend As Boolean, ByVal From_FL As String, ByVal To_FL As String, ByVal Only_from_Apt_FIR As String, ByVal Except_Apt_FIR__only_from_ As String, ByVal Only_to_Apt_FIR As String, ByVal Except_Apt_FIR__only_to_ As String, ByVal Not_from_Apt_FIR As String, ByVal Except_Apt_FIR__not_from_ As String, ByVal Not_to_Apt_FIR As String, ByVal Except_Apt_FIR__not_to_ As String, ByVal SRS_route As String, ByVal FromPos As Navigation.clsPosition, ByVal ToPos As Navigation.clsPosition)
        Initialize(Nummer, Annex, Airway, From_pkt, To_pkt, Closed, Weekend, From_FL, To_FL, Only_from_Apt_FIR, Except_Apt_FIR__only_from_, Only_to_Apt_FIR, Except_Apt_FIR__only_to_, Not_from_Apt_FIR, Except_Apt_FIR__not_from_, Not_to_Apt_FIR, Except_Apt_FIR__not_to_, SRS_route, FromPos, ToPos)
    End Sub

    ''' <summary>
    ''' Builds both end positions from integer latitude and longitude values.
    ''' </summary>
    Public Sub New(ByVal Nummer As Integer, ByVal Annex As String, ByVal Airway As String, ByVal From_pkt As String, ByVal To_pkt As String, ByVal Closed As Boolean, ByVal Weekend As Boolean, ByVal From_FL As String, ByVal To_FL As String, ByVal Only_from_Apt_FIR As String, ByVal Except_Apt_FIR__only_from_ As String, ByVal Only_to_Apt_FIR As String, ByVal Except_Apt_FIR__only_to_ As String, ByVal Not_from_Apt_FIR As String, ByVal Except_Apt_FIR__not_from_ As String, ByVal Not_to_Apt_FIR As String, ByVal Except_Apt_FIR__not_to_ As String, ByVal SRS_route As String, ByVal FromLat As Integer, ByVal FromLon As Integer, ByVal ToLat As Integer, ByVal ToLon As Integer)
        Initialize(Nummer, Annex, Airway, From_pkt, To_pkt, Closed, Weekend, From_FL, To_FL, Only_from_Apt_FIR, Except_Apt_FIR__only_from_, Only_to_Apt_FIR, Except_Apt_FIR__only_to_, Not_from_Apt_FIR, Except_Apt_FIR__not_from_, Not_to_Apt_FIR, Except_Apt_FIR__not_to_, SRS_route, FromLat, FromLon, ToLat, ToLon)
    End Sub

    ''' <summary>
    ''' Base overload, called first by both other Initialize overloads. It copies every scalar field
    ''' through its property.
    ''' </summary>
    Private Sub Initialize(ByVal Nummer As Integer, ByVal Annex As String, ByVal Airway As String, ByVal From_pkt As String, ByVal To_pkt As String, ByVal Closed As Boolean, ByVal Weekend As Boolean, ByVal From_FL As String, ByVal To_FL As String, ByVal Only_from_Apt_FIR As String, ByVal Except_Apt_FIR__only_from_ As String, ByVal Only_to_Apt_FIR As String, ByVal Except_Apt_FIR__only_to_ As String, ByVal Not_from_Apt_FIR As String, ByVal Except_Apt_FIR__not_from_ As String, ByVal Not_to_Apt_FIR As String, ByVal Except_Apt_FIR__not_to_ As String, ByVal SRS_route As String)
        Try
            Me.Nummer = Nummer
            Me.Annex = Annex
            Me.Airway = Airway
            Me.From_pkt = From_pkt
            Me.To_pkt = To_pkt
            Me.Closed = Closed
            Me.Weekend = Weekend
            Me.From_FL = From_FL
            Me.To_FL = To_FL
            Me.Only_from_Apt_FIR = Only_from_Apt_FIR
            Me.Except_Apt_FIR__only_from_ = Except_Apt_FIR__only_from_
            Me.Only_to_Apt_FIR = Only_to_Apt_FIR
            Me.Except_Apt_FIR__only_to_ = Except_Apt_FIR__only_to_
            Me.Not_from_Apt_FIR = Not_from_Apt_FIR
            Me.Except_Apt_FIR__not_from_ = Except_Apt_FIR__not_from_
            Me.Not_to_Apt_FIR = Not_to_Apt_FIR
            Me.Except_Apt_FIR__not_to_ = Except_Apt_FIR__not_to_
            Me.SRS_route = SRS_route
        Catch ex As Exception
            Throw New Exception("PPSData - clsRADData", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closed and Weekend arrive here as String and are passed on to the base overload's Boolean
    ''' parameters.
    ''' </summary>
    Private Sub Initialize(ByVal Nummer As Integer, ByVal Annex As String, ByVal Airway As String, ByVal From_pkt As String, ByVal To_pkt As String, ByVal Closed As String, ByVal Weekend As String, ByVal From_FL As String, ByVal To_FL As String, ByVal Only_from_Apt_FIR As String, ByVal Except_Apt_FIR__only_from_ As String, ByVal Only_to_Apt_FIR As String, ByVal Except_Apt_FIR__only_to_ As String, ByVal Not_from_Apt_FIR As String, ByVal Except_Apt_FIR__not_from_ As String, ByVal Not_to_Apt_FIR As String, ByVal Except_Apt_FIR__not_to_ As String, ByVal SRS_route As String, ByVal FromPos As Navigation.clsPosition, ByVal ToPos As Navigation.clsPosition)
        Try
            Initialize(Nummer, Annex, Airway, From_pkt, To_pkt, Closed, Weekend, From_FL, To_FL, Only_from_Apt_FIR, Except_Apt_FIR__only_from_, Only_to_Apt_FIR, Except_Apt_FIR__only_to_, Not_from_Apt_FIR, Except_Apt_FIR__not_from_, Not_to_Apt_FIR, Except_Apt_FIR__not_to_, SRS_route)
            Me.FromPos = FromPos
            Me.ToPos = ToPos
        Catch ex As Exception
            Throw New Exception("PPSData - clsRADData", ex)
        End Try
    End Sub

    Private Sub Initialize(ByVal Nummer As Integer, ByVal Annex As String, ByVal Airway As String, ByVal From_pkt As String, ByVal To_pkt As String, ByVal Closed As String, ByVal Weekend As String, ByVal From_FL As String, ByVal To_FL As String, ByVal Only_from_Apt_FIR As String, ByVal Except_Apt_FIR__only_from_ As String, ByVal Only_to_Apt_FIR As String, ByVal Except_Apt_FIR__only_to_ As String, ByVal Not_from_Apt_FIR As String, ByVal Except_Apt_FIR__not_from_ As String, ByVal Not_to_Apt_FIR As String, ByVal Except_Apt_FIR__not_to_ As String, ByVal SRS_route As String, ByVal FromLat As Integer, ByVal FromLon As Integer, ByVal ToLat As Integer, ByVal ToLon As Integer)
        Try
            Initialize(Nummer, Annex, Airway, From_pkt, To_pkt, Closed, Weekend, From_FL, To_FL, Only_from_Apt_FIR, Except_Apt_FIR__only_from_, Only_to_Apt_FIR, Except_Apt_FIR__only_to_, Not_from_Apt_FIR, Except_Apt_FIR__not_from_, Not_to_Apt_FIR, Except_Apt_FIR__not_to_, SRS_route)
            ' Each integer coordinate is converted to Single before the position is built, so
            ' FromLat 52 and FromLon 4 give a position of (52, 4).
            Dim Pos As New Navigation.clsPosition(CSng(FromLat), CSng(FromLon))
            FromPos = Pos
            Pos = New Navigation.clsPosition(CSng(ToLat), CSng(ToLon))
            ToPos = Pos
        Catch ex As Exception
            Throw New Exception("PPSData - clsRADData", ex)
        End Try
    End Sub


    'Returns true if AptId or FirId is included in Only and not in ExOnly
    Public Function CheckIcao(ByVal AptId As String, ByVal FirId As String, ByVal Only As String, ByVal ExOnly As String) As Boolean
        ' Starts as False. With a null Only list the result is therefore always False, because the
        ' exclusion checks below can only clear it.
        CheckIcao = False
        Try
            ' An airport id of "//" skips both lists and returns False. Any other id needs at
            ' least four characters because prefixes of length one to four are taken; a shorter id
            ' makes Substring throw, and the error is rethrown wrapped.
            If AptId <> "//" Then
                If Not Only Is Nothing Then
                    ' An entry matches when it equals the airport's first one, two, three or four
                    ' characters, the FIR id, or ALL, each enclosed in slashes. For AptId "EGLL",
                    ' FirId "EGTT" and Only "/EG/", the two-character test finds "/EG/" and the
                    ' result becomes True.
                    If Only.IndexOf("/" & AptId.Substring(0, 1) & "/") >= 0 Then CheckIcao = True
                    If Only.IndexOf("/" & AptId.Substring(0, 2) & "/") >= 0 Then CheckIcao = True
                    If Only.IndexOf("/" & AptId.Substring(0, 3) & "/") >= 0 Then CheckIcao = True
                    If Only.IndexOf("/" & AptId.Substring(0, 4) & "/") >= 0 Then CheckIcao = True
                    If Only.IndexOf("/" & FirId & "/") >= 0 Then CheckIcao = True
                    If Only.IndexOf("/ALL/") >= 0 Then CheckIcao = True
                End If
                If Not ExOnly Is Nothing Then
                    ' Exclusions are checked after inclusions, so an exclusion wins: with ExOnly
                    ' "/EGLL/" the same example returns False. ALL is recognised only in the
                    ' inclusion list.
                    If ExOnly.IndexOf("/" & AptId.Substring(0, 1) & "/") >= 0 Then CheckIcao = False
                    If ExOnly.IndexOf("/" & AptId.Substring(0, 2) & "/") >= 0 Then CheckIcao = False
                    If ExOnly.IndexOf("/" & AptId.Substring(0, 3) & "/") >= 0 Then CheckIcao = False
                    If ExOnly.IndexOf("/" & AptId.Substring(0, 4) & "/") >= 0 Then CheckIcao = False
                    If ExOnly.IndexOf("/" & FirId & "/") >= 0 Then CheckIcao = False
                End If
            End If
            Return CheckIcao
        Catch ex As Exception
            Throw New Exception("PPSData - clsRADData", ex)
        End Try
    End Function
End Class
