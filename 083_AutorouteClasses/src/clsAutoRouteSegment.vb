Imports SelnoTix.Legacy.Navigation

''' <summary>
''' One leg of a Fastrouting route as this library keeps it: from StartId at StartPos to SlutId
''' ("slut": end) at SlutPos, along an airway or direct, with its distance and levels.
''' </summary>
Public Class clsAutoRouteSegment
    Private m_Id As String
    ''' <summary>The key of the leg: as set, else "start-end" by point id.</summary>
    Public Property Id As String
        Get
            If m_Id Is Nothing Then Return StartId & "-" & SlutId
            Return m_Id
        End Get
        Set(ByVal value As String)
            m_Id = value
        End Set
    End Property
    Public Property StartId As String
    Public Property SlutId As String
    Public Property StartFIR As String
    Public Property EndFIR As String
    Public Property StartPos As clsPosition
    Public Property SlutPos As clsPosition
    Public Property FromIdInt As Integer
    Public Property ToIdInt As Integer
    Public Property Airway As String = ""
    Public Property Dist As Double
    Public Property Course As Double
    Public Property DistanceToDest As Double
    Public Property DistanceToSegment As Double
    ' The leg kinds and calculation methods of SelnoTix.Legacy.AutorouteClasses, which the auto-fastrouting wrapper converts to and from.
    Public Property Type As SelnoTix.Legacy.AutorouteClasses.ASType
    Public Property CalcMethod As SelnoTix.Legacy.AutorouteClasses.AutorouteCalcMethod
    Public Property Flightlevel As Integer
    Public Property ATCFlightlevel As Integer
    Public Property MinFL As Integer
    Public Property MaxFL As Integer
    Public Property HasAwyConnection As Boolean
    Public Property IsArrivalRoute As Boolean
    Public Property CruiseTables As List(Of String)
    ''' <summary>The legs that end the route after this one, when it joins an arrival route.</summary>
    Public Property RouteEnding As List(Of clsAutoRouteSegment)

    Public Overrides Function ToString() As String
        Return StartId & "-" & SlutId
    End Function
End Class
